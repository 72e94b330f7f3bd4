/*
 * Raises the slab's lower cover cu to 35 mm when, under one of the listed design codes, the slab
 * type becomes a bottom plate or single foundation. It writes the earlier value back when the type
 * changes to any other. m_orginalCu holds that earlier value, and the imported message provider's
 * visibility is kept in step with whether such a value is stored. Editing cu by hand after the
 * raise drops the stored value, so a later type change keeps the user's edit.
 */
using System;
using System.ComponentModel.Composition;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.DependencyRules.NomCu
{
  /// <summary>
  /// Raises the lower concrete cover of the slab to 35 mm for slab types that require it
  /// and restores the original value when the slab type changes back.
  /// </summary>
  [DependencyRuleMeta(new string[] { "Slab.SlabType", "Slab.cu" })]
  class SetNomCuOnSlabTypeChangeRule : AbstractDependencyRule
  {
    // NaN means there is nothing to restore; any other value is the cu in mm from before the
    // raise.
    double m_orginalCu = Double.NaN;

    public SetNomCuOnSlabTypeChangeRule()
      : base()
    {
    }

    [Import]
    public SetNomCuOnSlabTypeChangeMessageProvider MessageProvider { get; protected set; }

    /// <summary>
    /// Determinate if rule can be executed
    /// </summary>
    public override bool CanExecute(PropertyChangedEventArgs parameter)
    {
      switch (PositionProvider.Position.Common.DesignCode)
      {
        case "SIA 262:2013":
        case "SIA 262:2013 03":
        case "ETA":
        case "ETAD":
        case "ETAA":
        case "ETANOR":
        case "ETASWE":
        case "ETAFR":
        case "ETAIT":
        case "ETANL":
        case "ETAPL":
        case "ETAES":
          // By operator precedence this reads (note visible and cu changed) or slab type changed,
          // so a cu change only matters while a raise is pending.
          return MessageProvider.IsVisible && String.Equals(parameter.PropertyName, "Slab.cu") 
                 || String.Equals(parameter.PropertyName, "Slab.SlabType");
        default:
          return false;
      }
    }

    /// <summary>
    /// Execute PropertyChanged handler
    /// </summary>
    public override void Execute(PropertyChangedEventArgs parameter)
    {
      switch (parameter.PropertyName)
      {
        case "Slab.SlabType":
          {
            var cu = PositionProvider.Position.Geometry.Slab.Cu.get_Value(SellaVia.Measurement.Linear.mm);
            switch (PositionProvider.Position.Geometry.Slab.SlabType)
            {
              case SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate:
              case SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation:
                // Example: a cu of 30 is stored and set to 35, while a cu of 40 is left as is and
                // nothing is stored.
                if (cu < 35)
                {
                  m_orginalCu = PositionProvider.Position.Geometry.Slab.Cu.get_Value(SellaVia.Measurement.Linear.mm);
                  PositionProvider.Position.Geometry.Slab.Cu.set_Value(SellaVia.Measurement.Linear.mm, 35);
                  MessageProvider.IsVisible = true;
                }
                break;
              default:
                // A visible note marks a pending raise, so the stored cu is written back and then
                // cleared.
                if (MessageProvider.IsVisible)
                {
                  PositionProvider.Position.Geometry.Slab.Cu.set_Value(SellaVia.Measurement.Linear.mm, m_orginalCu);
                  m_orginalCu = Double.NaN;
                }
                break;
            }
          }
          break;
        case "Slab.cu":
          {
            if (MessageProvider.IsVisible)
            {
              // Clearing the stored value stops a later type change from overwriting the cu the
              // user just entered.
              m_orginalCu = Double.NaN;
            }
          }
          break;
      }
      // This sets visibility to whether a value is stored, and it overrides the true set in the
      // raise branch.
      MessageProvider.IsVisible = !Double.IsNaN(m_orginalCu);
    }

    protected override void OnPositionProviderChanged(object sender, PropertyChangedEventArgs e)
    {
      // A new position starts with nothing to restore and the note hidden.
      m_orginalCu = Double.NaN;
      MessageProvider.IsVisible = false;
    }
  }
}
