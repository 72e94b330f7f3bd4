/*
 * Keeps the attached viewport's Materials collection in step with a bound ObservableCollection of
 * Material. Change notifications are marshalled onto the behavior's dispatcher thread and applied
 * by OnMaterialsChangedCore: Reset rebuilds everything, and other actions remove old items and
 * then add new ones. The viewport's Disposing event clears its blocks and entities as well as its
 * materials. The Disposed event re-applies the bound materials only when HandleDisposed was true
 * at attach time.
 */
using System;
using System.Collections.Specialized;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Threading;
using devDept.Graphics;
using SOLRITO.Windows.Controls.Graphic3D.Controls;

namespace SOLRITO.Windows.Controls.Graphic3D.Behaviors
{
    class MaterialsBindingBehavior : Behavior<View3DViewportLayout>
    {
        public static readonly DependencyProperty MaterialsProperty =
            DependencyProperty.Register(nameof(Materials), typeof(ObservableCollection<Material>), typeof(MaterialsBindingBehavior));

        public MaterialsBindingBehavior()
        {
            // Sets the default explicitly; an object initializer or XAML attribute can still turn
            // it on before the behavior is attached.
            HandleDisposed = false;
        }

        #region Getters & Setters
        public ObservableCollection<Material> Materials { get => (ObservableCollection<Material>)GetValue(MaterialsProperty); set => SetValue(MaterialsProperty, value); }
        public bool HandleDisposed { get; set; }
        #endregion Getters & Setters

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property == MaterialsProperty)
            {
                if (e.OldValue != null)
                {
                    ((ObservableCollection<Material>)e.OldValue).CollectionChanged -= OnMaterialsChanged;
                }
                // Subscribes only when already attached. A collection assigned before attaching is
                // skipped here and subscribed once, by OnAttached.
                if (e.NewValue != null && AssociatedObject != null)
                {
                    ((ObservableCollection<Material>)e.NewValue).CollectionChanged += OnMaterialsChanged;
                    ResetMaterialChange();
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

            if (this.Materials != null)
            {
                // Picks up the collection set before attaching, which OnPropertyChanged skipped
                // while AssociatedObject was null.
                this.Materials.CollectionChanged += OnMaterialsChanged;
            }
            // Fills the viewport from the bound collection; if Materials is null, this only clears
            // the viewport's materials.
            this.ResetMaterialChange();

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            if (this.Materials != null)
            {
                this.Materials.CollectionChanged -= OnMaterialsChanged;
                // Only the bound materials are removed on detach; other materials in the viewport
                // stay.
                foreach (Material material in this.Materials)
                {
                    if (this.AssociatedObject.Materials.Contains(material))
                    {
                        this.AssociatedObject.Materials.Remove(material);
                    }
                }
            }
            AssociatedObject.RemoveHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));
            if (HandleDisposed)
            {
                AssociatedObject.RemoveHandler(View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }
            base.OnDetaching();
        }

        void OnDisposing(object sender, RoutedEventArgs e)
        {
            AssociatedObject.Blocks.Clear();
            AssociatedObject.Entities.Clear();
            AssociatedObject.Materials.Clear();
        }

        void OnDisposed(object sender, RoutedEventArgs e)
        {
            ResetMaterialChange();
        }

        void ResetMaterialChange()
        {
            // Synthesizes a Reset so the core replaces the viewport's materials with the bound
            // collection's current contents.
            OnMaterialsChanged(Materials, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        void OnMaterialsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            EventHandler<NotifyCollectionChangedEventArgs> action = this.OnMaterialsChangedCore;

            // On the dispatcher's thread the update runs inline. Otherwise Dispatcher.Invoke runs
            // it there, and the calling thread waits for it.
            if (this.CheckAccess())
            {
                action(sender, e);
            }
            else
            {
                this.Dispatcher.Invoke(action, sender, e);
            }
        }

        void OnMaterialsChangedCore(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Falls back to the sender only when Materials is null and the sender is an
            // ObservableCollection of Material or a subclass of it.
            ObservableCollection<Material> materials = this.Materials;
            if (materials == null && sender != null && typeof(ObservableCollection<Material>).IsAssignableFrom(sender.GetType()))
            {
                materials = (ObservableCollection<Material>)sender;
            }

            if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                // Reset re-adds the items in order with no Contains or null check, so every entry
                // of the bound collection, repeats included, is passed to Add.
                AssociatedObject.Materials.Clear();
                if (materials != null)
                {
                    foreach (Material material in materials)
                    {
                        AssociatedObject.Materials.Add(material);
                    }
                }
            }
            else
            {
                // Removals run before additions. A Replace of material A by B therefore leaves B,
                // and a Move removes and re-adds the same material.
                if (e.OldItems != null)
                {
                    foreach (Material material in e.OldItems)
                    {
                        if (AssociatedObject.Materials.Contains(material))
                        {
                            AssociatedObject.Materials.Remove(material);
                        }
                    }
                }
                if (e.NewItems != null)
                {
                    foreach (Material material in e.NewItems)
                    {
                        // Skips materials already present, for example ones added by other code.
                        if (!AssociatedObject.Materials.Contains(material))
                        {
                            AssociatedObject.Materials.Add(material);
                        }
                    }
                }
            }
        }
    }
}
