/*
 * Keeps a View3DViewportLayout's Blocks or Entities collection matching a bindable
 * ObservableCollection. Each behavior subscribes to CollectionChanged on whatever collection its
 * dependency property holds. Real changes, attaching, reassigning the property and, optionally,
 * the viewport's Disposed event all go through one handler that runs on the behavior's dispatcher
 * thread. A Reset rebuilds the viewport collection from scratch, while other actions remove the
 * old items and add the new ones, skipping items already absent or present. The viewport
 * collection is cleared on detach and whenever the viewport raises Disposing.
 */
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using SOLRITO.Windows.Controls.Graphic3D.Controls;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Interactivity;

namespace SOLRITO.Windows.Controls.Graphic3D.Behaviors
{
    /// <summary>
    /// Treats the viewport's Blocks as a mirror of the bound collection, so anything added to it
    /// directly is wiped by the next Reset, Disposing event or detach.
    /// </summary>
    internal class BlocksBindingBehavior : Behavior<View3DViewportLayout>
    {
        public BlocksBindingBehavior() : base()
        {

        }

        public ObservableCollection<Block> Blocks
        {
            get { return (ObservableCollection<Block>)GetValue(BlocksProperty); }
            set { SetValue(BlocksProperty, value); }
        }

        /// <summary>
        /// Defaults to null; attaching with a null value still empties the viewport's Blocks,
        /// because the Reset path clears before it copies.
        /// </summary>
        public static readonly DependencyProperty BlocksProperty =
            DependencyProperty.Register("Blocks", typeof(ObservableCollection<Block>), typeof(BlocksBindingBehavior),
                new PropertyMetadata(null));

        public bool AutoInvalidate
        {
            get { return (bool)GetValue(AutoInvalidateProperty); }
            set { SetValue(AutoInvalidateProperty, value); }
        }

        /// <summary>
        /// Plain CLR property, not bindable. OnAttached reads it and OnDetaching reads it again, so
        /// it should be set before attachment and left unchanged; otherwise the Disposed handler is
        /// not added and removed in matching pairs.
        /// </summary>
        public bool HandleDisposed { get; set; }

        /// <summary>
        /// When true, every handled change, including each Reset, ends with a viewport Invalidate;
        /// when false, no redraw is requested here.
        /// </summary>
        public static readonly DependencyProperty AutoInvalidateProperty =
            DependencyProperty.Register("AutoInvalidate", typeof(bool), typeof(BlocksBindingBehavior),
                new PropertyMetadata(false));

        /// <summary>
        /// Moves the CollectionChanged subscription from the old collection to the new one, then
        /// resyncs. This can run before attachment; in that case the resync returns early because
        /// AssociatedObject is null, and OnAttached does it later. Assigning null only
        /// unsubscribes.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property?.Name == nameof(Blocks))
            {
                if (e.OldValue != null)
                {
                    (e.OldValue as ObservableCollection<Block>).CollectionChanged -= OnBlocksChanged;
                }

                if (e.NewValue != null)
                {
                    (e.NewValue as ObservableCollection<Block>).CollectionChanged += OnBlocksChanged;

                    ResetBlocksChange();
                }
            }

            base.OnPropertyChanged(e);
        }

        protected override void OnAttached()
        {
            // Disposing always clears the viewport's Blocks. The Disposed handler, which refills
            // them, is hooked only when HandleDisposed is set.
            AssociatedObject.AddHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));

            if (HandleDisposed)
            {
                AssociatedObject.AddHandler(View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }

            // Initial sync: fills the viewport from whatever Blocks holds at attach time.
            ResetBlocksChange();

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            // Empties the viewport collection before unhooking, so blocks supplied through this
            // behavior do not stay in the view after detaching.
            AssociatedObject.Blocks.Clear();

            AssociatedObject.RemoveHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));

            if (HandleDisposed)
            {
                AssociatedObject.RemoveHandler(View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }

            base.OnDetaching();
        }

        private void OnDisposing(object sender, RoutedEventArgs e)
        {
            AssociatedObject.Blocks.Clear();
        }

        private void OnDisposed(object sender, RoutedEventArgs e)
        {
            ResetBlocksChange();
        }


        /// <summary>
        /// Builds a Reset event with the current Blocks as sender, so every full resync takes the
        /// same dispatcher-marshalled path as real collection changes.
        /// </summary>
        private void ResetBlocksChange()
        {
            OnBlocksChanged(Blocks, new System.Collections.Specialized.NotifyCollectionChangedEventArgs(
                System.Collections.Specialized.NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// Collection events may be raised on any thread. The core runs directly when already on
        /// the behavior's dispatcher thread, otherwise through a synchronous Dispatcher.Invoke, so
        /// the caller waits until the viewport is updated.
        /// </summary>
        private void OnBlocksChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            EventHandler<System.Collections.Specialized.NotifyCollectionChangedEventArgs> act = OnBlocksChangedCore;

            if (this.Dispatcher.CheckAccess())
                act(sender, e);
            else
                this.Dispatcher.Invoke(act, sender, e);

        }

        private void OnBlocksChangedCore(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            // Drops events that arrive before OnAttached sets the viewport or after detaching.
            if (AssociatedObject == null)
                return;

            ObservableCollection<Block> blocks = Blocks;

            // If the Blocks property is null but the event came from an
            // ObservableCollection<Block>, that sender becomes the source for a Reset.
            if (blocks == null && sender != null &&
                typeof(ObservableCollection<Block>).IsAssignableFrom(sender.GetType()))
            {
                blocks = (ObservableCollection<Block>)sender;
            }

            // Reset rebuilds in source order; for example, source [A, B] with view [C] yields view
            // [A, B].
            if (e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Reset)
            {
                AssociatedObject.Blocks.Clear();
                if (blocks != null)
                {
                    foreach (Block block in blocks)
                    {
                        AssociatedObject.Blocks.Add(block);
                    }
                }
            }
            else
            {
                //필요하면 메소드 상위 블럭을 그래픽창에서 제외 

                if (e.OldItems != null)
                {
                    // Remove and Replace supply OldItems. Move puts the same item in both lists,
                    // so it is removed here and appended again below, ending last in the view
                    // rather than at its new index.
                    foreach (Block block in e.OldItems)
                    {
                        if (AssociatedObject.Blocks.Contains(block))
                        {
                            AssociatedObject.Blocks.Remove(block);
                        }
                    }
                }

                if (e.NewItems != null)
                {
                    foreach (Block block in e.NewItems)
                    {
                        // The Contains checks keep the view free of duplicates. If the source
                        // holds block A twice, the view holds it once, and removing either copy
                        // from the source removes A from the view.
                        if (!AssociatedObject.Blocks.Contains(block))
                        {
                            //해당 뷰에 직접 등록.
                            AssociatedObject.Blocks.Add(block);
                        }
                    }
                }
            }

            if (AutoInvalidate)
            {
                //강제로 뷰를 갱신하는 방법
                AssociatedObject.Invalidate();
            }
        }
    }

    /// <summary>
    /// Same mirroring as BlocksBindingBehavior, applied to the viewport's Entities collection.
    /// </summary>
    internal class EntitiesBindingBehavior : Behavior<View3DViewportLayout>
    {
        public EntitiesBindingBehavior() : base()
        {

        }

        public ObservableCollection<Entity> Entities
        {
            get { return (ObservableCollection<Entity>)GetValue(EntitiesProperty); }
            set { SetValue(EntitiesProperty, value); }
        }

        public static readonly DependencyProperty EntitiesProperty =
            DependencyProperty.Register("Entities", typeof(ObservableCollection<Entity>), typeof(EntitiesBindingBehavior),
                new PropertyMetadata(null));

        public bool AutoInvalidate
        {
            get { return (bool)GetValue(AutoInvalidateProperty); }
            set { SetValue(AutoInvalidateProperty, value); }
        }

        public bool HandleDisposed { get; set; }

        public static readonly DependencyProperty AutoInvalidateProperty =
            DependencyProperty.Register("AutoInvalidate", typeof(bool), typeof(EntitiesBindingBehavior),
                new PropertyMetadata(false));

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (e.Property?.Name == nameof(Entities))
            {
                if (e.OldValue != null)
                {
                    (e.OldValue as ObservableCollection<Entity>).CollectionChanged -= OnEntitiesChanged;
                }

                if (e.NewValue != null)
                {
                    (e.NewValue as ObservableCollection<Entity>).CollectionChanged += OnEntitiesChanged;

                    // Resyncs immediately when the new collection is assigned; before attachment
                    // the core's AssociatedObject check makes this a no-op.
                    ResetEntitiesChange();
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

            ResetEntitiesChange();

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.Entities.Clear();

            AssociatedObject.RemoveHandler(View3DViewportLayout.DisposingEvent, new RoutedEventHandler(OnDisposing));

            if (HandleDisposed)
            {
                AssociatedObject.RemoveHandler(View3DViewportLayout.DisposedEvent, new RoutedEventHandler(OnDisposed));
            }

            base.OnDetaching();
        }

        private void OnDisposing(object sender, RoutedEventArgs e)
        {
            // Clears only the viewport side; the bound collection keeps its entities for a later
            // refill by OnDisposed or reattachment.
            AssociatedObject.Entities.Clear();
        }

        private void OnDisposed(object sender, RoutedEventArgs e)
        {
            ResetEntitiesChange();
        }

        private void ResetEntitiesChange()
        {
            OnEntitiesChanged(Entities, new System.Collections.Specialized.NotifyCollectionChangedEventArgs(
                System.Collections.Specialized.NotifyCollectionChangedAction.Reset));
        }

        private void OnEntitiesChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            EventHandler<System.Collections.Specialized.NotifyCollectionChangedEventArgs> act = OnEntitiesChangedCore;

            if (this.Dispatcher.CheckAccess())
                act(sender, e);
            else
                this.Dispatcher.Invoke(act, sender, e);
            
        }

        private void OnEntitiesChangedCore(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            if (AssociatedObject == null)
                return;

            ObservableCollection<Entity> entities = Entities;

            if (entities == null && sender != null &&
                typeof(ObservableCollection<Entity>).IsAssignableFrom(sender.GetType()))
            {
                entities = (ObservableCollection<Entity>)sender;
            }

            if (e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Reset)
            {
                AssociatedObject.Entities.Clear();
                if (entities != null)
                {
                    foreach (Entity entity in entities)
                    {
                        AssociatedObject.Entities.Add(entity);
                    }
                }
            }
            else
            {
                //필요하면 메소드 상위 블럭을 그래픽창에서 제외 

                if (e.OldItems != null)
                {
                    foreach (Entity entity in e.OldItems)
                    {
                        // The null test applies only to incremental changes; the Reset loop above
                        // copies every entry, null or not.
                        if (entity != null && AssociatedObject.Entities.Contains(entity))
                        {
                            AssociatedObject.Entities.Remove(entity);

                        }

                    }
                }
           

                if (e.NewItems != null)
                {
                    foreach (Entity entity in e.NewItems)
                    {
                        if (entity != null && !AssociatedObject.Entities.Contains(entity))
                        {
                            //해당 뷰에 직접 등록.
                            AssociatedObject.Entities.Add(entity);

                        }
                    }
                }
            }

            if (AutoInvalidate)
            {
                //강제로 뷰를 갱신하는 방법
                AssociatedObject.Invalidate();
            }
        }
    }
}
