/*
 * Keeps the attached viewport's TextStyles collection in step with a bound ObservableCollection of
 * TextStyle. Setting TextStyles moves the change subscription to the new collection and rebuilds,
 * and attaching re-subscribes and rebuilds. Every notification runs on the behavior's dispatcher
 * thread in OnTextStylesChangedCore, which rebuilds fully on Reset and otherwise applies removals
 * and then additions. Disposing the viewport clears its text styles, Disposed rebuilds them when
 * HandleDisposed was true at attach time, and AutoInvalidate can trigger a redraw after each
 * applied change.
 */
using System;
using System.Collections.Specialized;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Threading;
using devDept.Eyeshot;
using SOLRITO.Windows.Controls.Graphic3D.Controls;

namespace SOLRITO.Windows.Controls.Graphic3D.Behaviors
{
    class TextStylesBindingBehavior : Behavior<View3DViewportLayout>
    {
        public static readonly DependencyProperty TextStylesProperty =
            DependencyProperty.Register(nameof(TextStyles), typeof(ObservableCollection<TextStyle>), typeof(TextStylesBindingBehavior));
        /// <summary>
        /// Defaults to false, so changes reach the viewport without a forced redraw unless this is
        /// set.
        /// </summary>
        public static readonly DependencyProperty AutoInvalidateProperty =
            DependencyProperty.Register(nameof(AutoInvalidate), typeof(bool), typeof(TextStylesBindingBehavior), new PropertyMetadata(false));

        public TextStylesBindingBehavior()
        {
            // The Disposed handler is registered only if this is true when OnAttached runs, so
            // turning it on later has no effect until the next attach.
            HandleDisposed = false;
        }

        #region Getters & Setters
        public ObservableCollection<TextStyle> TextStyles { get => (ObservableCollection<TextStyle>)GetValue(TextStylesProperty); set => SetValue(TextStylesProperty, value); }
        public bool AutoInvalidate { get => (bool)GetValue(AutoInvalidateProperty); set => SetValue(AutoInvalidateProperty, value); }
        /// <summary>
        /// A plain CLR property, not bindable. OnAttached and OnDetaching each read it to add and
        /// remove the Disposed handler.
        /// </summary>
        public bool HandleDisposed { get; set; }
        #endregion Getters & Setters

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property == TextStylesProperty)
            {
                if (e.OldValue != null)
                {
                    ((ObservableCollection<TextStyle>)e.OldValue).CollectionChanged -= OnTextStylesChanged;
                }
                // This subscribes even before attach. The rebuild that follows then does nothing,
                // because OnTextStylesChangedCore returns while AssociatedObject is null.
                if (e.NewValue != null)
                {
                    ((ObservableCollection<TextStyle>)e.NewValue).CollectionChanged += OnTextStylesChanged;
                    ResetTextStylesChange();
                }
            }
            base.OnPropertyChanged(e);
        }

        protected override void OnAttached()
        {
            AssociatedObject.AddHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));
            if (HandleDisposed)
            {
                AssociatedObject.AddHandler(View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }

            if (this.TextStyles != null)
            {
                // Removing first keeps a collection already subscribed by OnPropertyChanged from
                // getting a second handler, which would apply each change twice. Removing a
                // handler that was never added has no effect.
                this.TextStyles.CollectionChanged -= OnTextStylesChanged;
                this.TextStyles.CollectionChanged += OnTextStylesChanged;
            }
            // Rebuilds now that AssociatedObject is set, since any reset raised before attach was
            // skipped.
            this.ResetTextStylesChange();

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            if (this.TextStyles != null)
            {
                this.TextStyles.CollectionChanged -= OnTextStylesChanged;
                // Only the bound styles are removed on detach; styles added to the viewport by
                // other code stay.
                foreach (TextStyle style in this.TextStyles)
                {
                    if (this.AssociatedObject.TextStyles.Contains(style))
                    {
                        this.AssociatedObject.TextStyles.Remove(style);
                    }
                }
            }
            // RemoveHandler matches a new delegate over the same target and method, so this undoes
            // the AddHandler from OnAttached.
            AssociatedObject.RemoveHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));
            if (HandleDisposed)
            {
                AssociatedObject.RemoveHandler(View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }
            base.OnDetaching();
        }

        void OnDisposing(object sender, RoutedEventArgs e)
        {
            AssociatedObject.TextStyles.Clear();
        }

        void OnDisposed(object sender, RoutedEventArgs e)
        {
            ResetTextStylesChange();
        }

        void ResetTextStylesChange()
        {
            // Synthesizes a Reset so the rebuild branch copies the bound collection's current
            // contents. If TextStyles is null, the viewport's styles end up empty.
            OnTextStylesChanged(TextStyles, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        void OnTextStylesChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            EventHandler<NotifyCollectionChangedEventArgs> action = this.OnTextStylesChangedCore;

            // Updates run inline on the dispatcher's own thread. From any other thread,
            // Dispatcher.Invoke runs them there and waits until they finish.
            if (this.CheckAccess())
            {
                action(sender, e);
            }
            else
            {
                this.Dispatcher.Invoke(action, sender, e);
            }
        }

        void OnTextStylesChangedCore(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Ignores notifications and resets that arrive while no viewport is attached.
            if (AssociatedObject == null)
            {
                return;
            }
            ObservableCollection<TextStyle> textStyles = this.TextStyles;
            // Falls back to the sender only if TextStyles is null and the sender is an
            // ObservableCollection of TextStyle or a subclass of it.
            if (textStyles == null && sender != null && typeof(ObservableCollection<TextStyle>).IsAssignableFrom(sender.GetType()))
            {
                textStyles = (ObservableCollection<TextStyle>)sender;
            }
            if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                // Reset empties the viewport's styles, including ones not from the bound
                // collection, then re-adds the bound ones in order. A style listed twice is added
                // once.
                AssociatedObject.TextStyles.Clear();
                if (textStyles != null)
                {
                    foreach (TextStyle style in textStyles)
                    {
                        if (!AssociatedObject.TextStyles.Contains(style))
                        {
                            AssociatedObject.TextStyles.Add(style);
                        }
                    }
                }
            }
            else
            {
                // Removals run before additions. A Replace of A by B therefore ends with B
                // present, and a Move removes and re-adds the same style.
                if (e.OldItems != null)
                {
                    foreach (TextStyle style in e.OldItems)
                    {
                        if (AssociatedObject.TextStyles.Contains(style))
                        {
                            AssociatedObject.TextStyles.Remove(style);
                        }
                    }
                }
                if (e.NewItems != null)
                {
                    foreach (TextStyle style in e.NewItems)
                    {
                        if (!AssociatedObject.TextStyles.Contains(style))
                        {
                            AssociatedObject.TextStyles.Add(style);
                        }
                    }
                }
            }
            // The redraw happens once per notification, after the whole batch of removals and
            // additions.
            if (AutoInvalidate)
            {
                AssociatedObject.Invalidate();
            }
        }
    }
}
