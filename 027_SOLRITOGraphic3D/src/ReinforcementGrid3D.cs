/*
 * Turns the reinforcement grid results of a service into 3D cylinders, one per bar. The service is
 * resolved from the service container and becomes the data context. Whenever its results or its
 * visibility flag change, the lower-layer bars and then the upper-layer bars are gathered into a
 * new list and assigned to Values. CreateObject3D sizes, places and turns each cylinder from the
 * bar's millimetre data.
 */
#region Using directives

using ASFrame.Extensions;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using Petzold.Media3D;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media.Media3D;

#endregion

namespace SOLRITO.Graphic3D
{
  internal class ReinforcementGrid3D : AGraphic3DList<IReinforcementGridService,
    IReinforcementBar, MeshWrapper3D<CylinderMesh>>
  {
    #region Constructors

    public ReinforcementGrid3D()
    {
    }

#endregion

    #region Methods

    protected override void Dispose()
    {
      // Nothing to do
    }

    protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
    {
      if (String.Equals(args.PropertyName, "ReinforcementGridResults"))
      {
        // A new list is built on every change, so a hidden grid or a grid without results assigns
        // an empty list rather than keeping the previous bars.
        ObservableCollection<IReinforcementBar> allBars = new ObservableCollection<IReinforcementBar>();

        if (DataContext.Reinforcement3DVisble && DataContext.ReinforcementGridResults != null)
        {
          foreach (var layer in DataContext.ReinforcementGridResults.LowerReinforcementLayer)
          {
            foreach (var bar in layer)
            {
              allBars.Add(bar);
            }
          }

          foreach (var layer in DataContext.ReinforcementGridResults.UpperReinforcementLayer)
          {
            foreach (var bar in layer)
            {
              allBars.Add(bar);
            }
          }
        }

        Values = allBars;
      }
      else if (String.Equals(args.PropertyName, "Reinforcement3DVisble"))
      {
        // A visibility change rebuilds through the same path. Switching the flag on re-reads the
        // current results, and switching it off yields an empty list.
        OnPropertyChanged(sender, new PropertyChangedEventArgs("ReinforcementGridResults"));
      }
    }

    protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
    {
        if (args.Property == DataContextProperty)
        {
          changeDataContextEvent(args);

          // if grid already has results
          if (args.NewValue != null && ((IReinforcementGridService) args.NewValue).ReinforcementGridResults != null)
          {
            // Without this call, a service that already holds results when it is attached would
            // show no bars until its next change notification.
            OnPropertyChanged(this, new PropertyChangedEventArgs("ReinforcementGridResults"));
          }
        }

        if (args.Property == ServiceContainerProperty)
        {
          // A null container gives a null data context.
          DataContext = args.NewValue != null ? ((IApplicationService) args.NewValue).GetService<IReinforcementGridService>() : null;
        }

        base.OnPropertyChanged(args);
    }

    protected override MeshWrapper3D<CylinderMesh> CreateObject3D(IReinforcementBar value)
    {
        // create 3D object
        var bar3D = new MeshWrapper3D<CylinderMesh>(new CylinderMesh
            { 
                Radius = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(value.Diameter / 2d, Linear.mm, LinearUnit),
                Length = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(value.Length, Linear.mm, LinearUnit)
            },
            new DiffuseMaterial(System.Windows.Media.Brushes.LightGray));

        // The scene's Y takes the model's Z, and the scene's Z takes the negated model Y. For
        // example, an insertion point of (100, 200, 30) mm is placed at (100, 30, -200) in
        // millimetres.
        bar3D.Transformation.OffsetX = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(value.InsertionPoint.X, Linear.mm, LinearUnit);
        bar3D.Transformation.OffsetY = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(value.InsertionPoint.Z, Linear.mm, LinearUnit);
        bar3D.Transformation.OffsetZ = -MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(value.InsertionPoint.Y, Linear.mm, LinearUnit);

        // The rotation centre is the wrapper's Center plus the translation just set, so the
        // offsets have to be assigned before this call.
        bar3D.centerRotation(new Point3D(bar3D.Center.OffsetX + bar3D.Transformation.OffsetX,
            bar3D.Center.OffsetY + bar3D.Transformation.OffsetY,
            bar3D.Center.OffsetZ + bar3D.Transformation.OffsetZ));
        // Each direction component scales a -90 degree turn. For example, direction (1, 0, 0)
        // gives only rotateZ(-90), and (0, 1, 0) gives only rotateX(-90).
        bar3D.rotateX(-90*value.Direction.Y);
        bar3D.rotateY(-90*value.Direction.Z);
        bar3D.rotateZ(-90*value.Direction.X);
        bar3D.AutoRefresh = true;
        return bar3D;
    }

    private void OnReinforcementGridChanged(object sender, EventArgs e)
    {
    }

    #endregion
  }
}
