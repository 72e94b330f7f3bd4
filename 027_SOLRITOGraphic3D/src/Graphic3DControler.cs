/*
 * Chooses and hosts a single child graphic for the current position: each DataContext change
 * builds Graphic3D or HDBS.Graphic3D according to IsHDBS. The Graphic3DProperty case removes and
 * disposes the previous graphic, adds the new one and gives it transparency, position and
 * container. A container change looks up the IViewController, whose swap calls Detach and Attach
 * with this object. The controller's notifications arrive in ModelPropertyChanged and either
 * replace DataContext or rebuild the graphic when IsHDBS flips.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Common;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
    #region Class Graphic3DControler (10h)
    /// <summary>
    /// Holds the view for the loaded position type. A SOLRITO position gets Graphic3D and an HDBS
    /// position gets HDBS.Graphic3D. The view is rebuilt whenever the position or its IsHDBS flag
    /// changes.
    /// </summary>
    class Graphic3DControler : AServiceContainerWrapper3D<HDBPosition>, IView
    {
        #region protected-definition
        /// <summary>
        /// Only the private setter changes the graphic. The DataContext and IsHDBS handlers always
        /// put in a new instance, so the old one is disposed each time.
        /// </summary>
        protected static DependencyPropertyKey Graphic3DKey = AHDBObject.RegisterReadOnly<AGraphic3DBase, Graphic3DControler>("Graphic3D", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion
        #region public-definition
        public static DependencyProperty Graphic3DProperty = Graphic3DKey.DependencyProperty;
        #endregion
        #region public-definition
        /// <summary>
        /// Setting this moves the attachment from the old controller to the new one.
        /// </summary>
        public static DependencyProperty ViewControllerProperty = AHDBObject.Register<IViewController, Graphic3DControler>("ViewController", null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        #endregion

        #region public-constructor
        public Graphic3DControler()
            : base()
        {
        }
        #endregion

        #region public-definition
        public AGraphic3DBase Graphic3D
        {
            [DebuggerStepThrough]
            get => GetValue<AGraphic3DBase>(this, Graphic3DProperty);
            [DebuggerStepThrough]
            private set => SetValue(this, Graphic3DKey, value);
        }
        #endregion
        #region public-definition
        public IViewController ViewController
        {
            [DebuggerStepThrough]
            get => GetValue<IViewController>(this, ViewControllerProperty);
            [DebuggerStepThrough]
            set => SetValue(this, ViewControllerProperty, value);
        }
        #endregion

        #region protected-method
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            //Setting new Position affects interupting the current graphic.
            //Therefore either SOLRITO3 Graphic3D or HDBS Graphic3D are set 
            //corresponding to their types of H-DB position
            switch (args.Property)
            {
                //DataContextProperty affects 
                case var any when any == DataContextProperty:
                    // A position change always replaces the graphic, even when its kind stays the
                    // same. A null position removes it.
                    IBasePosition model = (IBasePosition)args.NewValue;
                    if (model != null)
                    {
                        if (!model.IsHDBS)
                            Graphic3D = new Graphic3D(ServiceContainer);
                        else
                            Graphic3D = new HDBS.Graphic3D(ServiceContainer);
                    }
                    else
                    {
                        Graphic3D = null;
                    }
                    break;
                // Transparency is passed straight to the current graphic, which hands it to its
                // slab.
                case var any when any == AGraphic3DBase.TransparencyProperty || any == TransparencyProperty:
                    var graphic = Graphic3D;
                    if (graphic != null)
                    {
                        graphic.Transparency = (double)args.NewValue;
                    }
                    break;
                case var any when any == ServiceContainerProperty || any == ServiceContainerProperty:
                    // The new container's IViewController becomes ViewController, which runs its
                    // own case, and the current graphic gets the position and container again.
                    IApplicationService model2 = args.NewValue as IApplicationService;
                    //Set SOLRITO Calculation Model for Graphical Components
                    ViewController = model2 != null ? model2.GetService<IViewController>() : null;
                    if (Graphic3D != null)
                    {
                        setGraphicValues(Graphic3D, DataContext, model2);
                    }
                    break;
                case var any when any == Graphic3DProperty:
                    // The old graphic is removed from the scene before it is disposed. For
                    // Graphic3D, disposing drops its calculation event handlers and disposes its
                    // parts.
                    if (args.OldValue != null)
                    {
                        Remove((AGraphic3DBase)args.OldValue);
                        ((IDisposable)args.OldValue).Dispose();
                    }
                    //add new Graphic
                    if (args.NewValue != null)
                    {
                        var newGraphic = (AGraphic3DBase)args.NewValue;
                        Add(newGraphic);
                        //Apply some properties
                        newGraphic.Transparency = Transparency;
                        var dataContext = DataContext;
                        setGraphicValues(newGraphic, dataContext, ServiceContainer);
                    }
                    break;
                // Detach before Attach, so this view stays registered with one controller at most.
                case var any when any == ViewControllerProperty:
                    if (args.OldValue != null)
                    {
                        ((IViewController)args.OldValue).Detach(this);
                    }
                    if (args.NewValue != null)
                    {
                        ((IViewController)args.NewValue).Attach(this);
                    }
                    break;
            }
        }
        #endregion

        #region protected-method
        /// <summary>
        /// A null ViewController detaches this view. A null DataContext sets Graphic3D to null,
        /// which removes and disposes the hosted graphic.
        /// </summary>
        protected override void Dispose()
        {
            ViewController = null;
            DataContext = null;
        }
        #endregion

        #region protected-method
        protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
        }
        #endregion

        #region public-method
        /// <summary>
        /// An "IModel" notification takes the sender's Model as the position, and a model that is
        /// not an HDBPosition gives null. An IsHDBS notification builds a new graphic of the
        /// matching kind, and a new graphic is built even when the kind is unchanged.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case var any when any == nameof(IModel):
                    DataContext = ((IViewController)sender).Model as HDBPosition;
                    break;
                case var any when any == nameof(HDBPosition.IsHDBS):
                    if (!DataContext.IsHDBS)
                        Graphic3D = new Graphic3D(ServiceContainer);
                    else
                        Graphic3D = new HDBS.Graphic3D(ServiceContainer);
                    break;
            }
        }
        #endregion

        #region private-method
        /// <summary>
        /// Values are only set when the graphic's kind matches the position. For example, an HDBS
        /// graphic with a non-HDBS position is left untouched, while a null position is given to
        /// either kind.
        /// </summary>
        private void setGraphicValues(AGraphic3DBase graphic, IBasePosition dataContext, IApplicationService serviceContainer)
        {
            var wrapper = graphic as AServiceContainerWrapper3D<HDBPosition>;
            if (wrapper != null)
            {
                if (dataContext == null || !dataContext.IsHDBS)
                {
                    wrapper.DataContext = (HDBPosition)dataContext;
                    wrapper.ServiceContainer = ServiceContainer;
                }
            }
            else
            {
                var wrapperHDBS = graphic as AServiceContainerWrapper3D<SOLRITO.Contracts.HDBS.IPositionHDBS>;
                if (wrapperHDBS != null)
                {
                    if (dataContext == null || dataContext.IsHDBS)
                    {
                        wrapperHDBS.DataContext = (HDBPosition)dataContext;
                        wrapperHDBS.ServiceContainer = ServiceContainer;
                    }
                }
            }
        }
        #endregion
    }
    #endregion
}
