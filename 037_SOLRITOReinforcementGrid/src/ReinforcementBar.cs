/*
 * Plain data holder for IReinforcementBar: a diameter, a length, type text and a movable flag,
 * with direction and insertion point both stored as Media3D Vector3D values.
 */
namespace SOLRITO.ReinforcementGrid
{
  using SOLRITO.Contracts.EnumDictionary;
  using System.Windows.Media.Media3D;

  internal class ReinforcementBar : SOLRITO.Contracts.IReinforcementBar
  {

    #region "IReinforcementBar Members"

    public double Diameter { get; set; }

    public Vector3D Direction { get; set; }
    public string ElementType { get; set; }

    public Vector3D InsertionPoint { get; set; }

    public bool IsMovable { get; set; }

    public double Length { get; set; }

    #endregion "IReinforcementBar Members"
  }
}
