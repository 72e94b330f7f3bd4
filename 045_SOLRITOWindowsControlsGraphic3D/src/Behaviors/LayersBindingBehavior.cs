/*
 * Mirrors a bindable ObservableCollection of Eyeshot layers into the Layers collection of the
 * attached View3DViewportLayout. Assigning Layers moves the change subscription to the new
 * collection and rebuilds the viewport's layers. Each change notification is marshalled to the
 * behavior's dispatcher thread and applied in OnLayersChangedCore: Reset rebuilds everything, and
 * other actions remove old items and then add new ones. The viewport's Disposing event clears its
 * layers, and when HandleDisposed was true at attach time the Disposed event rebuilds them from
 * the bound collection.
 */
using System;
using System.Collections.Specialized;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Threading;
using devDept.Eyeshot;

namespace SOLRITO.Windows.Controls.Graphic3D.Behaviors
{
    class LayersBindingBehavior : Behavior<Controls.View3DViewportLayout>
    {
        /// <summary>
        /// Registered with no metadata, so it is null until bound or set.
        /// </summary>
        public static readonly DependencyProperty LayersProperty =
            DependencyProperty.Register(nameof(Layers), typeof(ObservableCollection<Layer>), typeof(LayersBindingBehavior));
        /// <summary>
        /// When true, every applied change ends with an Invalidate of the viewport; false by
        /// default.
        /// </summary>
        public static readonly DependencyProperty AutoInvalidateProperty =
            DependencyProperty.Register(nameof(AutoInvalidate), typeof(bool), typeof(LayersBindingBehavior), new PropertyMetadata(false));

        public LayersBindingBehavior()
        {
        }
        #region Getters & Setters
        public ObservableCollection<Layer> Layers { get => (ObservableCollection<Layer>)GetValue(LayersProperty); set => SetValue(LayersProperty, value); }
        public bool AutoInvalidate { get => (bool)GetValue(AutoInvalidateProperty); set => SetValue(AutoInvalidateProperty, value); }
        /// <summary>
        /// A plain CLR property, not bindable. OnAttached reads it to add the Disposed handler and
        /// OnDetaching reads it to remove that handler, so both see the same value only if it is
        /// left unchanged while attached.
        /// </summary>
        public bool HandleDisposed { get; set; }
        #endregion Getters & Setters

        /// <summary>
        /// Moves the collection-changed subscription from the old collection to the new one. When
        /// the new value is null, no reset runs and the viewport's layers are left as they are.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property == LayersProperty)
            {
                if (e.OldValue != null)
                {
                    ((ObservableCollection<Layer>)e.OldValue).CollectionChanged -= OnLayersChanged;
                }
                if (e.NewValue != null)
                {
                    ((ObservableCollection<Layer>)e.NewValue).CollectionChanged += OnLayersChanged;
                    // This also runs before attach; OnLayersChangedCore then returns early because
                    // AssociatedObject is null, and OnAttached does the rebuild instead.
                    ResetLayersChange();
                }
            }
            base.OnPropertyChanged(e);
        }

        protected override void OnAttached()
        {
            AssociatedObject.AddHandler(Controls.View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));
            if (HandleDisposed)
            {
                AssociatedObject.AddHandler(Controls.View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }

            // Fills the viewport from whatever collection was set before attaching.
            this.ResetLayersChange();

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            // Only the bound layers are removed on detach; entities, and layers added to the
            // viewport by other code, stay.
            if (this.Layers != null)
            {
                foreach (Layer layer in this.Layers)
                {
                    if (layer != null && this.AssociatedObject.Layers.Contains(layer))
                    {
                        this.AssociatedObject.Layers.Remove(layer);
                    }
                }
            }
            // RemoveHandler matches by delegate target and method, so a new RoutedEventHandler
            // over the same method undoes the AddHandler from OnAttached.
            this.AssociatedObject.RemoveHandler(Controls.View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));
            if (HandleDisposed)
            {
                AssociatedObject.RemoveHandler(Controls.View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }
            base.OnDetaching();
        }

        void OnDisposing(object sender, RoutedEventArgs e)
        {
            AssociatedObject.Layers.Clear();
        }

        void OnDisposed(object sender, RoutedEventArgs e)
        {
            ResetLayersChange();
        }

        void ResetLayersChange()
        {
            // Synthesizes a Reset so the full-rebuild path replaces the viewport's layers with the
            // bound collection's current contents. If Layers is null, the viewport's layers are
            // simply cleared.
            OnLayersChanged(Layers, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        void OnLayersChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            EventHandler<NotifyCollectionChangedEventArgs> action = this.OnLayersChangedCore;

            // CheckAccess is true on the thread that owns the behavior's dispatcher. A change
            // raised on any other thread is run there by Dispatcher.Invoke, which blocks the
            // raising thread until the update finishes.
            if (this.CheckAccess())
            {
                action(sender, e);
            }
            else
            {
                this.Dispatcher.Invoke(action, sender, e);
            }
        }

        void OnLayersChangedCore(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (AssociatedObject == null)
            {
                return;
            }
            // Prefers the bound collection. The sender is used only when Layers is null and the
            // sender is an ObservableCollection of Layer or a subclass of it.
            ObservableCollection<Layer> layers = this.Layers;
            if (layers == null && sender != null && typeof(ObservableCollection<Layer>).IsAssignableFrom(sender.GetType()))
            {
                layers = (ObservableCollection<Layer>)sender;
            }
            if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                // Reset drops every layer in the viewport, including ones that did not come from
                // the bound collection, then re-adds the bound ones in order. Null entries are
                // skipped and a repeated layer is added once, so [A, null, A] yields [A].
                AssociatedObject.Layers.Clear();
                if (layers != null)
                {
                    foreach (Layer layer in layers)
                    {
                        if (layer != null && !AssociatedObject.Layers.Contains(layer))
                        {
                            AssociatedObject.Layers.Add(layer);
                        }
                    }
                }
            }
            else
            {
                // Old items are removed before new ones are added. A Replace of A by B therefore
                // ends with B present, and a Move removes and re-adds the same layer.
                if (e.OldItems != null)
                {
                    foreach (Layer layer in e.OldItems)
                    {
                        if (layer != null && AssociatedObject.Layers.Contains(layer))
                        {
                            AssociatedObject.Layers.Remove(layer);
                        }
                    }
                }
                if (e.NewItems != null)
                {
                    foreach (Layer layer in e.NewItems)
                    {
                        // The Contains check keeps a layer already in the viewport, for example
                        // one added by other code, from being added a second time.
                        if (layer != null && !AssociatedObject.Layers.Contains(layer))
                        {
                            AssociatedObject.Layers.Add(layer);
                        }
                    }
                }
            }
            // Runs once per notification, after all removals and additions have been applied.
            if (AutoInvalidate)
            {
                AssociatedObject.Invalidate();
            }
        }
    }
}
