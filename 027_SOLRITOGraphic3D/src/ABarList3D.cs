/*
 * Builds and places the 3D stud rails of one position's rail list, relative to the slab that
 * getSlabSize and getOffsetY describe for derived classes. Setting ServiceContainer resolves the
 * calculation and arrangement services, and OnPropertyChanged moves event subscriptions from old
 * to new services. Calculated, Cleared and DragDropStudRail changes replace Values, and rails are
 * created one at a time in CreateObject3D. The shared IsDown flag comes from the rail list's
 * placing and decides which side of the insert offset every rail sits on.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media.Media3D;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using ASFrame.Extensions;

namespace SOLRITO.Graphic3D
{
  /// <summary>Renders a collection of <see cref="IStudRail"/> as <see cref="StudRail3D"/>.</summary>
  internal abstract class ABarList3D<DataContextType> : AGraphic3DList<DataContextType, IStudRail, StudRail3D> where DataContextType : IBasePosition
  {
    #region CalculationService
    /// <summary>Calculation service property key.</summary>
    protected static readonly DependencyPropertyKey  CalculationServiceKey = AHDBObject.RegisterReadOnly<ICalculationService, ABarList3D<DataContextType>>("CalculationService", (ICalculationService) null, 
                                                                          new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

    /// <summary>CalculationService dependency property.</summary>
    public static readonly DependencyProperty CalculationServiceProperty = CalculationServiceKey.DependencyProperty;

    /// <summary>Gets or sets the <see cref="ICalculationService"/>.</summary>
    public ICalculationService CalculationService
    {
      [System.Diagnostics.DebuggerStepThrough] get { return GetValue<ICalculationService>(this, CalculationServiceProperty); }
      // Set only through the read-only key, so outside code cannot assign the service directly; it
      // changes only when ServiceContainer changes.
      [System.Diagnostics.DebuggerStepThrough] protected set { SetValue(CalculationServiceKey, value); }
    }
    #endregion

    #region ArrangementService
    /// <summary>ArrangementService dependency property key.</summary>
    protected static readonly DependencyPropertyKey ArrangementServiceKey = AHDBObject.RegisterReadOnly<IArrangementService, ABarList3D<DataContextType>>("ArrangementService", (IArrangementService) null,
                                                                            new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

    /// <summary>ArrangementService dependency property.</summary>
    public static readonly DependencyProperty ArrangementServiceProperty = ArrangementServiceKey.DependencyProperty;

    /// <summary>Gets or sets the <see cref="IArrangementService"/>.</summary>
    public IArrangementService ArrangementService
    {
      [System.Diagnostics.DebuggerStepThrough] get { return GetValue<IArrangementService>(this, ArrangementServiceProperty); }
      [System.Diagnostics.DebuggerStepThrough] protected set { SetValue(ArrangementServiceKey, value); }
    }
    #endregion

    #region IsDown
    /// <summary>Position Placing Dependency Property.</summary>
    public static readonly DependencyProperty IsDownProperty = AHDBObject.Register<bool, ABarList3D<DataContextType>>("IsDown", false, 
                                                                                                                         new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

    /// <summary>Gets or sets the Element Placing.</summary>
    public bool IsDown
    {
      [System.Diagnostics.DebuggerStepThrough] get { return GetValue<bool>(this, IsDownProperty); }
      [System.Diagnostics.DebuggerStepThrough] set { SetValue(IsDownProperty, value); }
    }
    #endregion

    public ABarList3D()
    {
    }

    #region Overrides
    /// <summary>Returns the size of the slab.</summary>
    /// <param name="position">The position.</param>
    protected abstract Vector3D getSlabSize(DataContextType position);

    /// <summary>Gets the offset y.</summary>
    protected abstract double getOffsetY(DataContextType position);

    /// <summary>Called when [dispose]. This method is called when implementing <see cref="M:System.IDisposable.Dispose"/>.</summary>
    protected override void Dispose()
    {
      // Setting this to null goes through the ServiceContainer branch of OnPropertyChanged, which
      // nulls both services and so detaches this list's event handlers before the rails are
      // cleared.
      ServiceContainer = null;
      this.Clear();
    }

    /// <summary>Called when a dependency property of the object being proxied changed.</summary>
    protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
    {
      if (args.Property == AGraphic3DBase<DataContextType>.DataContextProperty)
      {
        DataContextType position = (DataContextType) args.NewValue;

        this.changeDataContextEvent(args);
        // The transformation needs the slab size of a real position, so a null data context leaves
        // the current offsets in place.
        if (position != null)
          this.setTransformation(position);
      }
      else if (args.Property == ServiceContainerProperty)
      {
        bool available = args.NewValue != null;
        // A null container sets both services to null, which in turn runs the unsubscribe branches
        // below.
        IApplicationService applicationService = (IApplicationService) args.NewValue;
        CalculationService = available ? applicationService.GetService<ICalculationService>() : null;
        ArrangementService = available ? applicationService.GetService<IArrangementService>() : null;
      }
      else if (args.Property == CalculationServiceProperty)
      {
        // The old service is unhooked before the new one is hooked, so a replaced service no
        // longer triggers a rebuild and no service calls the handlers twice.
        if (args.OldValue != null)
        {
          ((ICalculationService) args.OldValue).Calculated -= OnCalculated;
          ((ICalculationService) args.OldValue).Cleared -= OnCleared;
        }
        if (args.NewValue != null)
        {
          ((ICalculationService) args.NewValue).Calculated += OnCalculated;
          ((ICalculationService) args.NewValue).Cleared += OnCleared;
        }
      }
      else if (args.Property == ArrangementServiceProperty)
      {
        if (args.OldValue != null)
          ((IArrangementService) args.OldValue).PropertyChanged -= OnArrangementServiceChanged;
        if (args.NewValue != null)
          ((IArrangementService) args.NewValue).PropertyChanged += OnArrangementServiceChanged;
      }
      else if (args.Property == IsDownProperty)
      {
        // Objects3D is null before any rails exist; rails created later take IsDown in
        // CreateObject3D.
        if (this.Objects3D != null)
        {
          foreach (StudRail3D rail in this.Objects3D)
            rail.IsDown = IsDown;
        }
      }
      else
        base.OnPropertyChanged(args);
    }

    /// <summary>Called when [property changed event].</summary>
    protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
    {
      // Any property change from the observed source re-applies the slab-centred offsets for the
      // current data context.
      DataContextType position = DataContext;

      if (position != null)
        this.setTransformation(position);
    }

    /// <summary>Creates a new instance of an <see cref="StudRail3D"/>. Used in the
    /// <see cref="AGraphic3DList{DATACONTEXT,SOURCE,TARGET}.CreateObjects"/>
    /// </summary>
    /// <param name="value">The value to be converted.</param>
    protected override StudRail3D CreateObject3D(IStudRail value)
    {
      double offsetX, offsetY, offsetZ;
      StudRail3D rail3D = new StudRail3D(this.ServiceContainer, value);
      // The rail's own height is halved below and added to or subtracted from the insert offset,
      // for example insertOffsetY 100 and SizeY 20 give 110 when IsDown and 90 otherwise.
      double halfSlabThickness = rail3D.Content.Bounds.SizeY;
      double insertOffsetY = this.getOffsetY(this.DataContext);
      rail3D.IsDown = this.IsDown;
      // Insert points are in millimetres and are converted to the view's LinearUnit; plan Y
      // becomes negated Z, so an insert point (500, 200) gives X 500 mm and Z -200 mm.
      offsetX = Linear.mm.Create(value.InsertPoint.X).Value(this.LinearUnit);
      offsetY = this.IsDown ? insertOffsetY + halfSlabThickness / 2.0 : insertOffsetY - halfSlabThickness / 2.0;
      offsetZ = Linear.mm.Create(-value.InsertPoint.Y).Value(this.LinearUnit);
      rail3D.Transformation.OffsetX = offsetX;
      rail3D.Transformation.OffsetY = offsetY;
      rail3D.Transformation.OffsetZ = offsetZ;
      // The rotation centre is set to the rail's own X/Z offset first, so the direction angle
      // turns the rail about its insertion point rather than about the list origin.
      rail3D.centerRotationY(new Point3D(rail3D.Transformation.OffsetX, 0.0, rail3D.Transformation.OffsetZ));
      rail3D.rotateY(value.Direction.Angle);
      return rail3D;
    }
    #endregion

    /// <summary>Called when the ArrangementService Changed.</summary>
    protected virtual void OnArrangementServiceChanged(object sender, PropertyChangedEventArgs args)
    {
      // Only a DragDropStudRail change rebuilds the rails; all other arrangement properties are
      // ignored.
      if (args.PropertyName == nameof (ArrangementService.DragDropStudRail))
        this.Values = this.CreateValues(DataContext != null ? this.DataContext.RailList : null);
    }

    /// <summary>Set the transformation to match the current data context.</summary>
    protected virtual void setTransformation(DataContextType position)
    {
      Vector3D size = this.getSlabSize(position);
      // Centres the slab on the origin: a slab size of X 2000 and Z 1000 gives OffsetX -1000 and
      // OffsetZ +500, positive because rail Y is mapped to negative Z.
      Transformation.OffsetX = - (size.X / 2.0);
      Transformation.OffsetZ = + (size.Z / 2.0);
    }

    /// <summary>Called when [calculated].</summary>
    protected virtual void OnCalculated(object sender, EventArgs e)
    {
      this.Values = this.CreateValues(DataContext != null ? DataContext.RailList : null);
    }

    /// <summary>Called when [cleared].</summary>
    protected virtual void OnCleared(object sender, EventArgs e)
    {
      // Passing null empties Values without touching IsDown, since CreateValues only updates
      // IsDown for a non-null list.
      this.Values = this.CreateValues(null);
    }

    /// <summary>Creates the values.</summary>
    /// <param name="list">The studrail list.</param>
    /// <returns>ObservableCollection&lt;IStudRail&gt;.</returns>
    protected virtual ObservableCollection<IStudRail> CreateValues(IRailList list)
    {
      if (list != null)
      {
        // IsDown is set before the collection is returned, so rails created from it read the new
        // placing; any placing other than Below counts as up.
        this.IsDown = list.Placing == ElementPlacing.Below;
        return new ObservableCollection<IStudRail>(list);
      }
      // A null list gives null Values rather than an empty collection.
      return null;
    }
  }
}
