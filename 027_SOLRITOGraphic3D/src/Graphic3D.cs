/*
 * Builds and keeps up to date a 3D scene for one position: a slab, column and bar list made in the
 * constructor, plus either a steel shear head or a lattice girder model that the calculation
 * service's Calculated event builds and its Cleared event removes. Each part is a read-only
 * dependency property, and its case in OnPropertyChanged takes the old part out of the scene, adds
 * the new one and copies this container's DataContext, ServiceContainer, Viewport and EventSource
 * onto it. Changes of those container properties are pushed on to the slab, column and bar list.
 * Option colors reach the materials through one-way lambda bindings held in a list. Setting Slab3D
 * to null and back (ReAddSlab) runs the slab's case again after another part has changed.
 */
using ASFrame.Extensions;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Media3D;

using SOLRITO.Project;
using SOLRITO.Windows;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Contracts.EnumDictionary;
using Petzold.Media3D;
using SellaVia.Math;
using SellaVia.Common;
using SOLRITO.Contracts;
using Pririra.Graphic3D;
using System.Windows.Controls.Primitives;
using Hardcodet.Util.Dependencies;

namespace SOLRITO.Graphic3D
{
    /// <summary>
    /// Composite 3D view of one SOLRITO position: slab, column and bars always, plus either a
    /// steel shear head (SOLRITO product) or a lattice girder model (FDB product) after a
    /// calculation. Child parts receive DataContext, ServiceContainer, Viewport, EventSource and
    /// AutoRefresh through OnPropertyChanged.
    /// </summary>
    class Graphic3D : AServiceContainerWrapper3D<HDBPosition>
    {
        #region protected-definition
        /// <summary>
        /// Read-only registration: only the private Slab3D setter can change the value, and each
        /// change runs the Slab3DProperty case of OnPropertyChanged.
        /// </summary>
        protected static readonly DependencyPropertyKey Slab3DKey = AHDBObject.RegisterReadOnly<Slab3D, Graphic3D>("Slab3D", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region public-definition
        public static readonly DependencyProperty Slab3DProperty = Slab3DKey.DependencyProperty;
        #endregion
        #region protected-definition
        protected static readonly DependencyPropertyKey Column3DKey = AHDBObject.RegisterReadOnly<Column3D, Graphic3D>("Column3D", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region public-definition
        public static readonly DependencyProperty Column3DProperty = Column3DKey.DependencyProperty;
        #endregion
        #region protected-definition
        protected static readonly DependencyPropertyKey BarList3DKey = AHDBObject.RegisterReadOnly<BarList3D, Graphic3D>("BarList3D", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region public-definition
        public static readonly DependencyProperty BarList3DProperty = BarList3DKey.DependencyProperty;
        #endregion
        #region public-definition
        /// <summary>
        /// Holds the shear head built for HDB results; it is set to null when an FDB calculation
        /// arrives or the results are cleared.
        /// </summary>
        public static DependencyPropertyKey SteelShearHead3DKey = AHDBObject.RegisterReadOnly<ASteelShearHead3D, Graphic3D>("SteelShearHead3D", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region public-definition
        public static DependencyProperty SteelShearHead3DProperty = SteelShearHead3DKey.DependencyProperty;
        #endregion
        #region public-definition
        /// <summary>
        /// Registered under the name "LatticeGrider". It holds the Model3DGroup built from FDB
        /// results, and its case in OnPropertyChanged only adds it to or removes it from the scene,
        /// with no context copied onto it.
        /// </summary>
        public static DependencyPropertyKey LatticeGrider3DKey = AHDBObject.RegisterReadOnly<Model3DGroup, Graphic3D>("LatticeGrider", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region public-definition
        public static DependencyProperty LatticeGrider3DProperty = LatticeGrider3DKey.DependencyProperty;
        #endregion
        #region public-definition
        /// <summary>
        /// Turns ISteelShearHeadResults into the shear head part in OnSolritoCalculated.
        /// </summary>
        public SteelShearHead3DFactory SteelShearHead3DFactory { get; set; }
        #endregion
        #region public-definition
        /// <summary>
        /// Builds the lattice girder group in OnFdbCalculated. Whether it reads its color option
        /// itself or gets a material pushed by FdbIIColor depends on m_bindPririraOptionDirect.
        /// </summary>
        public PririraModel3DFactory PririraModel3DFactory { get; set; }
        #endregion
        #region public-definition
        public Slab3D Slab3D
        {
            [DebuggerStepThrough]
            get => GetValue<Slab3D>(this, Slab3DProperty);
            [DebuggerStepThrough]
            private set => SetValue(this, Slab3DKey, value);
        }
        #endregion
        #region public-definition
        public Column3D Column3D
        {
            [DebuggerStepThrough]
            get => GetValue<Column3D>(this, Column3DProperty);
            [DebuggerStepThrough]
            private set => SetValue(this, Column3DKey, value);
        }
        #endregion
        #region public-definition
        public BarList3D BarList3D
        {
            [DebuggerStepThrough]
            get => GetValue<BarList3D>(this, BarList3DProperty);
            [DebuggerStepThrough]
            private set => SetValue(this, BarList3DKey, value);
        }
        #endregion
        #region public-definition
        public ASteelShearHead3D SteelShearHead3D
        {
            [DebuggerStepThrough]
            get => GetValue<ASteelShearHead3D>(this, SteelShearHead3DProperty);
            [DebuggerStepThrough]
            private set => SetValue(this, SteelShearHead3DKey, value);
        }
        #endregion
        #region public-definition
        public Model3DGroup LatticeGrider
        {
            [DebuggerStepThrough]
            get => GetValue<Model3DGroup>(this, LatticeGrider3DProperty);
            [DebuggerStepThrough]
            private set => SetValue(this, LatticeGrider3DKey, value);
        }
        #endregion
        #region private-definition
        /// <summary>
        /// Each change moves the Cleared and Calculated subscriptions from the old service to the
        /// new one. The ServiceContainer case sets it from the container.
        /// </summary>
        public static DependencyProperty CalculationServiceProperty = AHDBObject.Register<ICalculationService, Graphic3D>("CalculationService", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region private-definition
        public ICalculationService CalculationService
        {
            [DebuggerStepThrough]
            get => GetValue<ICalculationService>(this, CalculationServiceProperty);
            [DebuggerStepThrough]
            set => SetValue(this, CalculationServiceProperty, value);
        }
        #endregion

        #region public-constructor
        /// <summary>
        /// The order matters: the factories exist before any part, and each part assignment runs
        /// its OnPropertyChanged case, which adds it to the scene. AutoRefresh is set last, so its
        /// case reaches all three parts.
        /// </summary>
        public Graphic3D(IApplicationService serviceContainer)
        {
            serviceContainer.ThrowIfNull(nameof(serviceContainer));
            m_serviceContainer = serviceContainer;
            m_bindings = new List<LambdaBinding>();
            IOptionsService optionsService = serviceContainer.GetService<IOptionsService>();

            // The flag starts false, so the constructor takes the else branch. The factory is
            // built without the container, and the color option is pushed into its material
            // provider through FdbIIColor.
            if (m_bindPririraOptionDirect)
            {
                PririraModel3DFactory = new PririraModel3DFactory(serviceContainer);
            }
            else
            {
                PririraModel3DFactory = new PririraModel3DFactory();

                FdbIIColor = optionsService.Options3D.LatticeGirdersFDBIIColorOption.Value;
                // CreateFdbIIBinding sets FdbIIColor from the option again and binds later option
                // changes to that setter.
                m_fdbIIBinding = CreateFdbIIBinding();
            }
            SteelShearHead3DFactory = new SteelShearHead3DFactory(serviceContainer);

            Column3D = new Column3D();
            // Front and back material each get their own binding, so a column color change
            // replaces both with new DiffuseMaterials built by CreateMaterial.
            Column3D.Geometry.Material = CreateMaterial(optionsService.Options3D.ColumnColorOption.Value);
            m_bindings.Add(LambdaBinding.BindOneWay(
                () => optionsService.Options3D.ColumnColorOption.Value,
                () => Column3D.Geometry.Material,
                CreateMaterial));
            Column3D.Geometry.BackMaterial = CreateMaterial(optionsService.Options3D.ColumnColorOption.Value);
            m_bindings.Add(LambdaBinding.BindOneWay(
                () => optionsService.Options3D.ColumnColorOption.Value,
                () => Column3D.Geometry.BackMaterial,
                CreateMaterial));

            BarList3D = new BarList3D();

            Slab3D = new Slab3D();
            // The first slab material is fully opaque. Later color changes go through the
            // two-argument overload with the slab's current Transparency, so transparency 50 gives
            // alpha (byte)(255 - 127.5) = 127.
            Slab3D.Geometry.Material = CreateMaterial(optionsService.Options3D.SlabColorOption.Value);
            m_bindings.Add(LambdaBinding.BindOneWay(
                () => optionsService.Options3D.SlabColorOption.Value,
                () => Slab3D.Geometry.Material,
                (color) => {
                    return CreateMaterial(color, Slab3D.Transparency);
                }));
            Slab3D.Geometry.BackMaterial = CreateMaterial(optionsService.Options3D.SlabColorOption.Value);
            m_bindings.Add(LambdaBinding.BindOneWay(
                () => optionsService.Options3D.SlabColorOption.Value,
                () => Slab3D.Geometry.BackMaterial,
                (color) => {
                    return CreateMaterial(color, Slab3D.Transparency);
                }));

            // Runs the AutoRefresh case, which sets true on the slab, column and bar list created
            // above.
            AutoRefresh = true;
        }
        #endregion

        #region private-definition
        /// <summary>
        /// When true, the factory gets the container and the lattice binding is rebuilt after each
        /// FDB model. When false, this class pushes the color into the factory's material provider.
        /// </summary>
        private bool m_bindPririraOptionDirect = false;
        #endregion
        #region private-definition
        private readonly IApplicationService m_serviceContainer;
        #endregion
        #region private-definition
        private readonly List<LambdaBinding> m_bindings;
        #endregion
        #region private-definition
        private Color m_fdbIIColor;
        #endregion
        #region private-definition
        /// <summary>
        /// Does nothing when the color is unchanged. A present lattice group is taken out of the
        /// scene, the material is replaced, the group is added again and then the slab is re-added.
        /// Without a lattice group only the material is replaced.
        /// </summary>
        private Color FdbIIColor
        {
            get => m_fdbIIColor;
            set
            {
                if (!Equals(m_fdbIIColor, value))
                {
                    m_fdbIIColor = value;
                    if (LatticeGrider != null)
                    {
                        var lattice = LatticeGrider;
                        // Null runs the LatticeGrider3DProperty case, which removes the group;
                        // assigning it back adds the same instance again.
                        LatticeGrider = null;
                        if (!m_bindPririraOptionDirect)
                        {
                            PririraModel3DFactory.MaterialProvider.Material = CreateMaterial(value);
                        }
                        LatticeGrider = lattice;
                        ReAddSlab();
                    }
                    else
                    {
                        if (!m_bindPririraOptionDirect)
                        {
                            PririraModel3DFactory.MaterialProvider.Material = CreateMaterial(value);
                        }
                    }
                }
            }
        }
        #endregion
        #region private-definition
        private LambdaBinding m_fdbIIBinding;
        #endregion

        #region protected-method
        /// <summary>
        /// Order: AutoRefresh off first, so the parts stop refreshing before their context is
        /// cleared. A null container sets CalculationService to null, which unsubscribes Cleared
        /// and Calculated. A null DataContext is pushed to the parts. The opening listener on the
        /// shear head is removed last.
        /// </summary>
        protected override void Dispose()
        {
            this.AutoRefresh = false;
            ServiceContainer = null;
            DataContext = null;
            if (SteelShearHead3D != null) removeBinding(SteelShearHead3D, ASteelShearHead3D.OpeningListProperty, OnSteelShearHeadOpeningsChanged);
            // The empty using blocks only call Dispose on each part; the using statement skips a
            // part that is null.
            using (Slab3D)
            { }
            using (Column3D)
            { }
            using (BarList3D)
            { }
        }
        #endregion
        #region protected-method
        /// <summary>
        /// Plain PropertyChanged notifications are not handled here; all reactions go through the
        /// dependency property overload below.
        /// </summary>
        protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
        }
        #endregion
        #region protected-method
        /// <summary>
        /// One case per property. The context cases pass a value on to existing parts, and the part
        /// cases swap a part in the scene.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            switch (args.Property)
            {
                //handel DataContext
                case var any when any == DataContextProperty:
                    {
                        // Anything that is not an HDBPosition, null included, reaches the parts as
                        // null.
                        HDBPosition model = args.NewValue as HDBPosition;
                        //Set SOLRITO Calculation Model for Graphical Components
                        if (Slab3D != null)
                        {
                            Slab3D.DataContext = model;
                        }
                        if (Column3D != null)
                        {
                            Column3D.DataContext = model;
                        }
                        if (BarList3D != null)
                        {
                            BarList3D.DataContext = model;
                        }

                        break;
                    }
                case var any when any == ServiceContainerProperty || any == ServiceContainerProperty:
                    {
                        // Setting CalculationService here runs its own case, which moves the event
                        // subscriptions to the new container's service, or drops them when the
                        // container is null.
                        IApplicationService model = args.NewValue as IApplicationService;
                        //Set SOLRITO Calculation Model for Graphical Components
                        CalculationService = model != null ? model.GetService<ICalculationService>() : null;
                        if (Slab3D != null)
                        {
                            Slab3D.ServiceContainer = model;
                        }
                        if (Column3D != null)
                        {
                            Column3D.ServiceContainer = model;
                        }
                        if (BarList3D != null)
                        {
                            BarList3D.ServiceContainer = model;
                        }
                        
                        break;
                    }
                case var any when any == ViewportProperty || any == ViewportProperty:
                    {
                        Viewport3D model = args.NewValue as Viewport3D;
                        if (Slab3D != null)
                        {
                            Slab3D.Viewport = model;
                        }
                        if (Column3D != null)
                        {
                            Column3D.Viewport = model;
                        }
                        if (BarList3D != null)
                        {
                            BarList3D.Viewport = model;
                        }
                        
                        break;
                    }
                case var any when any == EventSourceProperty || any == EventSourceProperty:
                    {
                        FrameworkElement model = args.NewValue as FrameworkElement;
                        if (Slab3D != null)
                        {
                            Slab3D.EventSource = model;
                        }
                        if (Column3D != null)
                        {
                            Column3D.EventSource = model;
                        }
                        if (BarList3D != null)
                        {
                            BarList3D.EventSource = model;
                        }
                        
                        break;
                    }
                // Only the slab takes part in transparency; the column, bars and shear head keep
                // their materials.
                case var any when any == AGraphic3DBase.TransparencyProperty || any == TransparencyProperty:
                    {
                        var slab = Slab3D;
                        if (slab != null)
                        {
                            slab.Transparency = (double)args.NewValue;
                        }

                        break;
                    }
                case var any when any == AutoRefreshProperty || any == AutoRefreshProperty:
                    {
                        var value = (bool)args.NewValue;
                        if (Slab3D != null)
                        {
                            Slab3D.AutoRefresh = value;
                        }
                        if (Column3D != null)
                        {
                            Column3D.AutoRefresh = value;
                        }
                        if (BarList3D != null)
                        {
                            BarList3D.AutoRefresh = value;
                        }
                        
                        break;
                    }
                // A slab can be set before or after the context, so the current Transparency,
                // EventSource, ServiceContainer, DataContext and Viewport are copied onto each new
                // slab. ReAddSlab relies on this.
                case var any when any == Slab3DProperty:
                    {
                        //Remove the Slab
                        if (args.OldValue != null) Remove((Slab3D)args.OldValue);

                        //add new Slab
                        if (args.NewValue != null)
                        {
                            var slab = (Slab3D)args.NewValue;
                            Add(slab);

                            //Apply some properties
                            slab.Transparency = Transparency;
                            slab.EventSource = EventSource;
                            slab.ServiceContainer = ServiceContainer;
                            slab.DataContext = DataContext;
                            slab.Viewport = Viewport;
                        }
                        
                        break;
                    }

                case var any when any == Column3DProperty:
                    {
                        if (args.OldValue != null) Remove((Column3D)args.OldValue);

                        if (args.NewValue != null)
                        {
                            var column = (Column3D)args.NewValue;
                            Add(column);

                            //Apply some properties

                            column.EventSource = EventSource;
                            column.ServiceContainer = ServiceContainer;
                            column.DataContext = DataContext;
                            column.Viewport = Viewport;
                        }
                        
                        break;
                    }

                case var any when any == BarList3DProperty:
                    {
                        if (args.OldValue != null) Remove((BarList3D)args.OldValue);

                        if (args.NewValue != null)
                        {
                            var barList = (BarList3D)args.NewValue;
                            Add(barList);

                            //Apply some properties

                            barList.EventSource = EventSource;
                            barList.ServiceContainer = ServiceContainer;
                            barList.DataContext = DataContext;
                            barList.Viewport = Viewport;
                        }
                        
                        break;
                    }

                // The old shear head loses its opening listener along with its place in the scene,
                // so a discarded head no longer reaches the slab.
                case var any when any == SteelShearHead3DProperty:
                    {
                        if (args.OldValue != null)
                        {
                            var shearHead = (ASteelShearHead3D)args.OldValue;
                            Remove(shearHead);
                            removeBinding(shearHead, ASteelShearHead3D.OpeningListProperty, OnSteelShearHeadOpeningsChanged);
                        }
                        if (args.NewValue != null)
                        {
                            var shearHead = (ASteelShearHead3D)args.NewValue;
                            Add(shearHead);
                            // From now on, every change of the head's OpeningList calls
                            // OnSteelShearHeadOpeningsChanged, which copies the openings into the
                            // slab.
                            addBinding(shearHead, ASteelShearHead3D.OpeningListProperty, OnSteelShearHeadOpeningsChanged);

                            if (DataContext != null)
                            {
                                // Centres the head in the slab thickness and then moves it toward
                                // one face by the position's shear head distance. For example h =
                                // 300, head height 100 and distance 40 give 100 - 40 = 60 for
                                // top-placed slab types and -100 + 40 = -60 otherwise.
                                double offsetY = 0d;
                                if (SlabIsTop(DataContext.Geometry.Slab.SlabType))
                                    offsetY = ((DataContext.Geometry.Slab.h.Value(LinearUnit) - shearHead.Content.Bounds.SizeY) / 2) - (DataContext.StealShearHead[LinearUnit]);
                                else
                                    offsetY = -((DataContext.Geometry.Slab.h.Value(LinearUnit) - shearHead.Content.Bounds.SizeY) / 2) + (DataContext.StealShearHead[LinearUnit]);
                                shearHead.Transformation.OffsetY = offsetY;
                                // Openings are added only when a position is set; without one the
                                // head keeps its default offset and no openings.
                                shearHead.AddOpenings(DataContext);

                            }
                            break;
                        }

                        break;
                    }
                case var any when any == LatticeGrider3DProperty:
                    {
                        if (args.OldValue != null)
                        {
                            var pririra = (Model3DGroup)args.OldValue;
                            Remove(pririra);
                        }
                        if (args.NewValue != null)
                        {
                            var pririra = (Model3DGroup)args.NewValue;
                            Add(pririra);
                        }

                        break;
                    }
                // Handlers come off the old service before going onto the new one, so a replaced
                // service cannot call this view again.
                case var any when any == CalculationServiceProperty:
                    {
                        if(args.OldValue != null)
                        {
                            ((ICalculationService)args.OldValue).Cleared -= OnCleared;
                            ((ICalculationService)args.OldValue).Calculated -= OnCalculated;
                        }
                        if (args.NewValue != null)
                        {
                            ((ICalculationService)args.NewValue).Cleared += OnCleared;
                            ((ICalculationService)args.NewValue).Calculated += OnCalculated;
                        }
                        break;
                    }
            }
        }
        #endregion
        #region private-method
        /// <summary>
        /// Opaque material; a new brush and material are made on every call, so each binding update
        /// gets its own instance.
        /// </summary>
        private Material CreateMaterial(Color color)
        {
            return new DiffuseMaterial(new SolidColorBrush(color));
        }
        #endregion
        #region private-method
        private Material CreateMaterial(Color color, double transparency)
        {
            // Maps transparency 0–100 to alpha 255–0: 0 gives 255 (opaque), 40 gives 255 - 102 =
            // 153, and 100 gives 0. The cast truncates the fraction.
            return new DiffuseMaterial(new SolidColorBrush(Color.FromArgb((byte)(255 - (2.55 * transparency)), color.R, color.G, color.B)));           
        }
        #endregion

        #region private-method
        /// <summary>
        /// The product decides which result part exists: HDB drops the lattice and builds a shear
        /// head, and FDB drops the shear head and builds a lattice. Any other product changes
        /// nothing.
        /// </summary>
        private void OnCalculated(object sender, EventArgs e)
        {
            var dataContext = DataContext;
            switch (dataContext.Common.Product)
            {
                case EProduct.HDB:
                    LatticeGrider = null;
                    OnSolritoCalculated(dataContext);
                    break;
                case EProduct.FDB:
                    SteelShearHead3D = null;
                    OnFdbCalculated(dataContext);
                    break;
            }
        }
        #endregion

        #region private-method
        /// <summary>
        /// Results that are not ISteelShearHeadResults reach the factory as null. The slab is
        /// re-added only when a head came back.
        /// </summary>
        private void OnSolritoCalculated(HDBPosition dataContext)
        {
            //Set ShearHead3D
            if (dataContext != null)
                SteelShearHead3D = this.SteelShearHead3DFactory.createSteelShearHead(dataContext.Results as ISteelShearHeadResults);
            if (SteelShearHead3D != null)
            {
                //by chaning the content, the slab is set new.
                ReAddSlab();
            }

        }
        #endregion

        #region private-method
        /// <summary>
        /// Nothing is built when there are no eta results, but a lattice already present still gets
        /// the rebinding and slab re-add below.
        /// </summary>
        private void OnFdbCalculated(HDBPosition dataContext)
        {
            var etaResult = dataContext.GetPririraEtaResults();
            if (etaResult != null)
            {
                var stopwatch = new Stopwatch();

                stopwatch.Start();

                var model3D = PririraModel3DFactory.CreateModel(etaResult);

                stopwatch.Stop();

                if (model3D != null)
                {
                    Transform3DGroup transformGroup = null;
                    // Any transform the factory set is kept: it is used as the group or wrapped in
                    // a new one, and the translations are appended after it.
                    if (typeof(Transform3DGroup).IsAssignableFrom(model3D.Transform.GetType()))
                    {
                        transformGroup = (Transform3DGroup)model3D.Transform;
                    }
                    else
                    {
                        transformGroup = new Transform3DGroup();
                        transformGroup.Children.Add(model3D.Transform);
                    }
                    //Verschieben auf Position im Querschnitt
                    transformGroup.Children.Add(new TranslateTransform3D(0, -(dataContext.Geometry.Slab.h.Value(LinearUnit) - model3D.Bounds.SizeY) / 2, 0));
                    //Verschieben auf Position im Querschnitt
                    transformGroup.Children.Add(new TranslateTransform3D(0, dataContext.Geometry.Slab.Cu.Value(LinearUnit), 0));
                    transformGroup.Children.Add(new TranslateTransform3D(Column3D.Transformation.OffsetX + Column3D.Center.OffsetX, 0, Column3D.Transformation.OffsetZ + Column3D.Center.OffsetZ));

                    model3D.Transform = transformGroup;
                }

                // A null model leaves the property empty. In direct mode the old binding is
                // dropped here and made again below once a lattice exists.
                LatticeGrider = model3D;
                
                if (this.m_bindPririraOptionDirect) m_fdbIIBinding = null;
                
            }

            if (LatticeGrider != null)
            {
                if (this.m_bindPririraOptionDirect)
                    m_fdbIIBinding = CreateFdbIIBinding();
                ReAddSlab();
            }
        }
        #endregion

        #region private-method
        /// <summary>
        /// Reads the option color into FdbIIColor first, so the factory material is current before
        /// the binding takes over later changes through the same setter.
        /// </summary>
        private LambdaBinding CreateFdbIIBinding()
        {
            var optionService = m_serviceContainer.GetService<IOptionsService>();
            FdbIIColor = optionService.Options3D.LatticeGirdersFDBIIColorOption.Value;
            return LambdaBinding.BindOneWay(() => optionService.Options3D.LatticeGirdersFDBIIColorOption.Value, () => FdbIIColor);
        }
        #endregion

        #region private-method
        /// <summary>
        /// Running the Slab3DProperty case again takes the slab out of the scene, adds it back and
        /// copies the context properties onto it once more.
        /// </summary>
        private void ReAddSlab()
        {
            //by chaning the content, the slab is set new.
            var slab = Slab3D;
            Slab3D = null;
            Slab3D = slab;
        }
        #endregion

        #region private-method
        /// <summary>
        /// Both result parts are removed; their cases take them out of the scene, and for the shear
        /// head also its opening listener.
        /// </summary>
        private void OnCleared(object sender, EventArgs e)
        {
            SteelShearHead3D = null;
            LatticeGrider = null;
        }
        #endregion

        #region private-method
        private void OnSteelShearHeadOpeningsChanged(object sender, EventArgs args)
        {
            // Runs only through the listener on the current shear head, so SteelShearHead3D is set
            // whenever it fires.
            Slab3D.AddOpenings(SteelShearHead3D.OpeningList);
        }
        #endregion

        #region private-method
        /// <summary>
        /// Only bottom plates and single foundations place the shear head toward the upper face; every
        /// other type uses the lower face.
        /// </summary>
        private bool SlabIsTop(SlabTyp slabType)
        {
            return slabType == SlabTyp.BottomPlate || slabType == SlabTyp.SingleFoundation;
        }
        #endregion

        #region private-method
        /// <summary>
        /// The listener is registered for the runtime type of obj. It must be removed with the same
        /// handler, which the shear head swap and Dispose do through removeBinding.
        /// </summary>
        private void addBinding(object obj, DependencyProperty property, EventHandler handler)
        {
            var binding = new Binding("MyDataProperty");
            var descriptor = DependencyPropertyDescriptor.FromProperty(property, obj.GetType());
            descriptor.AddValueChanged(obj, handler);
        }
        #endregion

        #region private-method
        private void removeBinding(object obj, DependencyProperty property, EventHandler handler)
        {
            var binding = new Binding("MyDataProperty");
            var descriptor = DependencyPropertyDescriptor.FromProperty(property, obj.GetType());
            descriptor.RemoveValueChanged(obj, handler);
        }
        #endregion
    }
}
