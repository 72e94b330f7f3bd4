/*
 * Holds the settings of a reinforcement mesh: a mesh type name and X and Y offsets for each of two
 * directions, one direction value and two layer numbers. The constructor sets the layers to 1 and
 * 2. GetXMLValues and SetXMLValues write and read the same ten names, and the description text
 * names only the X mesh type.
 */
namespace SOLRITO.ReinforcementGrid
{
  using SOLRITO.ReinforcementGrid.Ressource;
  using SellaVia;
  using SellaVia.Data;
  using System;
  using System.Xml;

  [Serializable()]
  internal class ReinforcementMeshOptions : SOLRITO.Contracts.IReinforcementGridMeshOptions
  {
    /// <summary>
    /// These layer values equal the second arguments given for LayerX and LayerY in SetXMLValues.
    /// </summary>
    public ReinforcementMeshOptions()
    {
      this.LayerX = 1;
      this.LayerY = 2;
    }

    public SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition ReinforcementElementPosition { get; set; }

    #region IReinforcementGridMesh Members

    public string ElementType
    {
      get { return "Reinforcement Mesh"; }
    }

    public string ElementType_Description
    {
      // YMeshType is not shown here; for example, XMeshType "M1" gives the resource text followed
      // by ": M1".
      get { return string.Format("{0}: {1}", ReinforcementGrid.Mesh, this.XMeshType); }
    }

    public string XMeshType { get; set; }

    public double XOffsetX { get; set; }

    public double XOffsetY { get; set; }

    public string YMeshType { get; set; }

    public double YOffsetX { get; set; }

    public double YOffsetY { get; set; }

    /// <summary>
    /// A single number, not a vector as in ReinforcementBar, and written and read as a double.
    /// </summary>
    public double Direction { get; set; }

    #endregion

    #region IReinforcementGridElementOptions Members

    public int LayerX { get; set; }

    public int LayerY { get; set; }

    #endregion

    #region IDataXMLValues Members

    public string GetXMLValues()
    {
      // A null mesh type is written as the text None instead of calling ToString() on null, which
      // would throw; on a non-null string ToString() returns the same text.
      return string.Empty + XML.ValueString("XMeshType", this.XMeshType != null ? this.XMeshType.ToString() : "None") +
                            XML.ValueString("XOffsetX", this.XOffsetX.ToString()) +
                            XML.ValueString("XOffsetY", this.XOffsetY.ToString()) +
                            XML.ValueString("YMeshType", this.YMeshType != null ? this.YMeshType.ToString() : "None") +
                            XML.ValueString("YOffsetX", this.YOffsetX.ToString()) +
                            XML.ValueString("YOffsetY", this.YOffsetY.ToString()) +
                            XML.ValueString("ReinforcementElementPosition", this.ReinforcementElementPosition.ToString()) +
                            XML.ValueString("Direction", this.Direction.ToString()) +
                            XML.ValueString("LayerX", LayerX.ToString()) +
                            XML.ValueString("LayerY", LayerY.ToString());
    }

    public void SetXMLValues(XmlNode xmlNode)
    {
      if (xmlNode != null)
      {
        // The second argument here is the empty string, not the None text that GetXMLValues writes
        // for a null mesh type.
        this.XMeshType = xmlNode.SelectSingleNode("XMeshType").GetAttributes("value", "");
        this.XOffsetX = xmlNode.SelectSingleNode("XOffsetX").GetAttributes("value", 0d);
        this.XOffsetY = xmlNode.SelectSingleNode("XOffsetY").GetAttributes("value", 0d);
        this.YMeshType = xmlNode.SelectSingleNode("YMeshType").GetAttributes("value", "");
        this.YOffsetX = xmlNode.SelectSingleNode("YOffsetX").GetAttributes("value", 0d);
        this.YOffsetY = xmlNode.SelectSingleNode("YOffsetY").GetAttributes("value", 0d);
        // Read back by the enum name that GetXMLValues wrote, with the enum's default value as the
        // second argument.
        this.ReinforcementElementPosition = xmlNode.SelectSingleNode("ReinforcementElementPosition").ParseEnum<SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition>("value", default(SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition));
        this.Direction = xmlNode.SelectSingleNode("Direction").GetAttributes("value", 0d);
        this.LayerX = xmlNode.SelectSingleNode("LayerX").GetAttributes("value", 1);
        this.LayerY = xmlNode.SelectSingleNode("LayerY").GetAttributes("value", 2);
      }
    }
    #endregion
  }
}
