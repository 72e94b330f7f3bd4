/*
 * Assembles one position's 3D view from three child visuals (a slab, a support and a bar list),
 * each held in a read-only dependency property and added to this container when assigned. The
 * constructor creates the children and ties their front and back materials to the colour options,
 * so each colour change builds a fresh material. Changes to this container's data context, service
 * container, viewport, event source and auto-refresh flag are copied to every child that exists;
 * transparency goes only to the slab. The slab's Size is watched through a property descriptor,
 * and each new size is pushed to the support and the bar list as their SlabSize.
 */
namespace SOLRITO.Graphic3D.HDBS
{
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;
    using System.Windows.Media.Media3D;
    using ASFrame.Extensions;
    using Hardcodet.Util.Dependencies;
    using SOLRITO.Contracts;
    using SOLRITO.Contracts.HDBS;

    internal class Graphic3D : AServiceContainerWrapper3D<IPositionHDBS>
    {
        #region Protected Fields

        /// <summary>
        /// The <see cref="Slab3D"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey Slab3DKey =
            AHDBObject.RegisterReadOnly<Slab3D, Graphic3D>(nameof(Slab3D), null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        /// <summary>
        /// The <see cref="Support3DKey"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey Support3DKey =
            AHDBObject.RegisterReadOnly<Support3D, Graphic3D>(nameof(Support3D), null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        /// <summary>
        /// The <see cref="BarList3DKey"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey BarList3DKey =
            AHDBObject.RegisterReadOnly<BarList3D, Graphic3D>(nameof(BarList3D), null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        #endregion

        #region Public Dependency Properties

        /// <summary>
        /// The <see cref="Slab3D"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty Slab3DProperty =
            Slab3DKey.DependencyProperty;

        /// <summary>
        /// The <see cref="Support3D"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty Support3DProperty =
            Support3DKey.DependencyProperty;

        /// <summary>
        /// The <see cref="BarList3D"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty BarList3DProperty =
            BarList3DKey.DependencyProperty;

        #endregion

        #region Private Fields

        /// <summary>
        /// Holds the one-way bindings from the colour options to the child materials, created in
        /// the constructor.
        /// </summary>
        private readonly List<LambdaBinding> m_bindings;

        #endregion

        #region Public Contstructors

        /// <summary>
        /// The service container is read here only for the options service; the children receive a
        /// ServiceContainer later, when this container's own ServiceContainer is set and forwarded.
        /// </summary>
        public Graphic3D(IApplicationService serviceContainer)
        {
            m_bindings = new List<LambdaBinding>();

            //变更模型的颜色
            IOptionsService optionsService = serviceContainer.GetService<IOptionsService>();

            // Assigning through the private setter raises the Support3DProperty change handled
            // below, which adds the child to this container and copies the current event source,
            // services, data context and viewport to it.
            Support3D = new Support3D();
            // Front and back faces get separate material objects from the same column colour, and
            // each has its own binding, so a later option change replaces both.
            Support3D.Geometry.Material = this.CreateMaterial(optionsService.Options3D.ColumnColorOption.Value);
            // Each time the column colour option changes, the binding writes
            // CreateMaterial(colour) into the support's front material; the assignment above
            // supplies the starting value.
            this.m_bindings.Add(LambdaBinding.BindOneWay(() => optionsService.Options3D.ColumnColorOption.Value,
                    () => Support3D.Geometry.Material,
                    this.CreateMaterial));
            Support3D.Geometry.BackMaterial = this.CreateMaterial(optionsService.Options3D.ColumnColorOption.Value);
            this.m_bindings.Add(LambdaBinding.BindOneWay(() => optionsService.Options3D.ColumnColorOption.Value,
                    () => Support3D.Geometry.BackMaterial,
                    this.CreateMaterial));

            // The bar list gets no material binding here.
            BarList3D = new BarList3D();

            Slab3D = new Slab3D();
            // The starting slab materials come from the opaque single-argument overload. The
            // bindings below rebuild them with the slab's current Transparency folded into the
            // alpha channel.
            Slab3D.Geometry.Material = this.CreateMaterial(optionsService.Options3D.SlabColorOption.Value);
            // The converter reads Slab3D.Transparency at the moment the colour option changes and
            // passes it to the two-argument CreateMaterial.
            this.m_bindings.Add(LambdaBinding.BindOneWay(() => optionsService.Options3D.SlabColorOption.Value,
                    () => Slab3D.Geometry.Material,
                    (color) => this.CreateMaterial(color, Slab3D.Transparency)));
            Slab3D.Geometry.BackMaterial = this.CreateMaterial(optionsService.Options3D.SlabColorOption.Value);
            this.m_bindings.Add(LambdaBinding.BindOneWay(() => optionsService.Options3D.SlabColorOption.Value,
                    () => Slab3D.Geometry.BackMaterial,
                    (color) => this.CreateMaterial(color, Slab3D.Transparency)));
            // Auto-refresh is switched on last, after all three children exist, so the
            // AutoRefreshProperty branch forwards it to each of them.
            AutoRefresh = true;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the value of the <see cref="Slab3D"/> property.
        /// </summary>
        public Slab3D Slab3D
        {
            get { return GetValue<Slab3D>(Slab3DProperty); }
            private set { SetValue(Slab3DKey, value); }
        }

        /// <summary>
        /// Gets the value of the <see cref="Support3D"/> property.
        /// </summary>
        public Support3D Support3D
        {
            get { return GetValue<Support3D>(Support3DProperty); }
            private set { SetValue(Support3DKey, value); }
        }

        /// <summary>
        /// Gets the value of the <see cref="BarList3D"/> property.
        /// </summary>
        public BarList3D BarList3D
        {
            get { return GetValue<BarList3D>(BarList3DProperty); }
            private set { SetValue(BarList3DKey, value); }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Auto-refresh is cleared before the other resets. Clearing ServiceContainer and
        /// DataContext forwards nulls to each child through the branches below. The slab's size
        /// listener is removed explicitly because the Slab3D property itself is never cleared here,
        /// so the Slab3DProperty branch that would detach it does not run.
        /// </summary>
        protected override void Dispose()
        {
            AutoRefresh = false;
            ServiceContainer = null;
            DataContext = null;
            if (Slab3D != null) this.removeBinding(Slab3D, Slab3D.SizeProperty, this.OnSlabSizeChanged);
            // A using block on a null reference skips Dispose, so each child is disposed only if
            // it exists; the empty bodies are there only to call Dispose.
            using (Slab3D) { }
            using (Support3D) { }
            using (BarList3D) { }
        }

        /// <summary>
        /// Property-name notifications from the data context are ignored at this level; only the
        /// dependency-property changes below are acted on.
        /// </summary>
        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
        }

        /// <summary>
        /// Each branch forwards one of this container's settings to the children. The null checks
        /// let a setting change before a child has been assigned.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == DataContextProperty)
            {
                var data = (IPositionHDBS)args.NewValue;

                if (Slab3D != null) Slab3D.DataContext = data;
                if (Support3D != null) Support3D.DataContext = data;
                if (BarList3D != null) BarList3D.DataContext = data;
            }
            else if (args.Property == ServiceContainerProperty)
            {
                var serviceContainer = (IApplicationService)args.NewValue;

                if (Slab3D != null) Slab3D.ServiceContainer = serviceContainer;
                if (Support3D != null) Support3D.ServiceContainer = serviceContainer;
                if (BarList3D != null) BarList3D.ServiceContainer = serviceContainer;
            }
            else if (args.Property == ViewportProperty)
            {
                var viewport = (Viewport3D)args.NewValue;

                if (Slab3D != null) Slab3D.Viewport = viewport;
                if (Support3D != null) Support3D.Viewport = viewport;
                if (BarList3D != null) BarList3D.Viewport = viewport;
            }
            else if (args.Property == EventSourceProperty)
            {
                var eventSource = (FrameworkElement)args.NewValue;

                if (Slab3D != null) Slab3D.EventSource = eventSource;
                if (Support3D != null) Support3D.EventSource = eventSource;
                if (BarList3D != null) BarList3D.EventSource = eventSource;
            }
            else if (args.Property == TransparencyProperty)
            {
                // Only the slab takes transparency; the support and bar list keep their option
                // colours.
                var transparency = (double)args.NewValue;

                if (Slab3D != null) Slab3D.Transparency = transparency;
            }
            else if (args.Property == AutoRefreshProperty)
            {
                var autoRefresh = (bool)args.NewValue;

                if (Slab3D != null) Slab3D.AutoRefresh = autoRefresh;
                if (Support3D != null) Support3D.AutoRefresh = autoRefresh;
                if (BarList3D != null) BarList3D.AutoRefresh = autoRefresh;
            }
            else if (args.Property == Slab3DProperty)
            {
                // A replaced slab is removed from the container and detached from the size
                // listener, so it no longer drives SlabSize.
                if (args.OldValue != null)
                {
                    var slab3D = (Slab3D)args.OldValue;
                    this.Remove(slab3D);
                    this.removeBinding(slab3D, Slab3D.SizeProperty, this.OnSlabSizeChanged);
                }
                if (args.NewValue != null)
                {
                    // The new slab is given every current setting, including transparency. The
                    // forwarding branches above only fire when a setting changes later, so a slab
                    // added afterwards would otherwise miss them.
                    var slab3D = (Slab3D)args.NewValue;
                    this.Add(slab3D);
                    slab3D.Transparency = this.Transparency;
                    slab3D.EventSource = this.EventSource;
                    slab3D.ServiceContainer = this.ServiceContainer;
                    slab3D.DataContext = this.DataContext;
                    slab3D.Viewport = this.Viewport;
                    // From here on, each change of this slab's Size calls OnSlabSizeChanged.
                    this.addBinding(slab3D, Slab3D.SizeProperty, this.OnSlabSizeChanged);
                }
            }
            else if (args.Property == Support3DProperty)
            {
                // The support is swapped like the slab, but without transparency or a size
                // listener.
                if (args.OldValue != null)
                {
                    var point = (Support3D)args.OldValue;
                    this.Remove(point);
                }
                if (args.NewValue != null)
                {
                    var point = (Support3D)args.NewValue;
                    this.Add(point);
                    point.EventSource = this.EventSource;
                    point.ServiceContainer = this.ServiceContainer;
                    point.DataContext = this.DataContext;
                    point.Viewport = this.Viewport;
                }
            }
            else if (args.Property == BarList3DProperty)
            {
                // The bar list is swapped the same way as the support.
                if (args.OldValue != null)
                {
                    var barList3D = (BarList3D)args.OldValue;
                    this.Remove(barList3D);
                }
                if (args.NewValue != null)
                {
                    var barList3D = (BarList3D)args.NewValue;
                    this.Add(barList3D);
                    barList3D.EventSource = this.EventSource;
                    barList3D.ServiceContainer = this.ServiceContainer;
                    barList3D.DataContext = this.DataContext;
                    barList3D.Viewport = this.Viewport;
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Opaque overload: the colour's own alpha is kept unchanged.
        /// </summary>
        private Material CreateMaterial(Color color)
        {
            return new DiffuseMaterial(new SolidColorBrush(color));
        }

        private Material CreateMaterial(Color color, double transparency)
        {
            // Transparency is a percentage turned into alpha, replacing the colour's own alpha: 0
            // gives 255, 100 gives 0, and 40 gives 255 - 102 = 153. The cast truncates, so 33
            // gives 170.85, which becomes 170.
            return new DiffuseMaterial(new SolidColorBrush(Color.FromArgb((byte)(255.0d - 2.55d * transparency), color.R, color.G, color.B)));
        }

        /// <summary>
        /// 板块尺寸变化时
        /// </summary>
        private void OnSlabSizeChanged(object sender, System.EventArgs args)
        {
            // The size is read from the current Slab3D rather than from the arguments, and the
            // same Vector3D is copied to whichever of the support and bar list exist.
            Vector3D slabSize = this.Slab3D.Size;
            if (this.Support3D != null)
            {
                this.Support3D.SlabSize = slabSize;
            }
            if (this.BarList3D != null)
            {
                this.BarList3D.SlabSize = slabSize;
            }
        }

        private void addBinding(object obj, DependencyProperty property, System.EventHandler handler)
        {
            // The descriptor is looked up for the object's runtime type, and AddValueChanged
            // registers the handler for this one instance. The descriptor keeps the handler
            // referenced until a matching RemoveValueChanged call.
            System.ComponentModel.DependencyPropertyDescriptor dependencyPropertyDescriptor = System.ComponentModel.DependencyPropertyDescriptor.FromProperty(property, obj.GetType());
            dependencyPropertyDescriptor.AddValueChanged(obj, handler);
        }

        private void removeBinding(object obj, DependencyProperty property, System.EventHandler handler)
        {
            // Removal needs the same object, property and handler as addBinding. A method group on
            // the same instance compares equal to the delegate that was added.
            System.ComponentModel.DependencyPropertyDescriptor dependencyPropertyDescriptor = System.ComponentModel.DependencyPropertyDescriptor.FromProperty(property, obj.GetType());
            dependencyPropertyDescriptor.RemoveValueChanged(obj, handler);
        }
        #endregion
    }
}
