/*
 * Holds the settings of a basic grid with two bar directions, X and Y, each with a diameter, a
 * spacing and an offset, plus two layer numbers and a double-stave flag. The constructor sets the
 * layers to 1 and 2. GetXMLValues writes every setting as a named entry, and SetXMLValues reads
 * the same names back, so the two methods must list the same names for a stored grid to load
 * again. ElementType_Description builds the display text from the two diameters and spacings.
 */
namespace SOLRITO.ReinforcementGrid
{
  using SOLRITO.ReinforcementGrid.Ressource;
  using SellaVia;
  using SellaVia.Data;
  using System;
  using System.Xml;

  /// <summary>
  /// The Serializable attribute lets the framework's binary serializer copy instances; all
  /// properties are plain doubles, ints, a bool and an enum.
  /// </summary>
  [Serializable()]
  internal class ReinforcementBasicGridOptions : SOLRITO.Contracts.IReinforcementGridBasicGridOptions,
                                                 IDataXMLValues
  {
    /// <summary>
    /// These layer values equal the second arguments passed when SetXMLValues reads LayerX and
    /// LayerY, so a new grid and a freshly read one start with the same layers.
    /// </summary>
    public ReinforcementBasicGridOptions()
    {
      this.LayerX = 1;
      this.LayerY = 2;
    }

    public SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition ReinforcementElementPosition { get; set; }

    #region IReinforcementGridBasicGridOptions Members

    public string ElementType
    {
      get { return "Basic Grid"; }
    }

    public string ElementType_Description
    {
      // Example: XDiameter 10, XDistanceyY 150, YDiameter 8 and YDistanceyX 200 give the resource
      // text followed by ": ø10-150; ø8-200".
      get { return string.Format("{0}: ø{1}-{2}; ø{3}-{4}", ReinforcementGrid.BasicGrid, this.XDiameter, this.XDistanceyY, this.YDiameter, this.YDistanceyX); }
    }

    public double XDiameter { get; set; }

    public double XDistanceyY { get; set; }

    public double XOffsetY { get; set; }

    public double YDiameter { get; set; }

    public double YDistanceyX { get; set; }

    public double YOffsetX { get; set; }

    public bool IsDoubleStave { get; set; }

    #endregion

    #region IReinforcementGridElementOptions Members

    public int LayerX { get; set; }

    public int LayerY { get; set; }

    #endregion

    #region IDataXMLValues Members

    /// <summary>
    /// Joins one named entry per property in a fixed order; double.ToString() formats with the
    /// current culture, so the decimal separator in the text depends on the machine's settings.
    /// </summary>
    public string GetXMLValues()
    {
      return string.Empty + XML.ValueString("XDiameter", this.XDiameter.ToString()) +
                            XML.ValueString("XDistanceyY", this.XDistanceyY.ToString()) +
                            XML.ValueString("XOffsetY", this.XOffsetY.ToString()) +
                            XML.ValueString("YDiameter", this.YDiameter.ToString()) +
                            XML.ValueString("YDistanceyX", this.YDistanceyX.ToString()) +
                            XML.ValueString("YOffsetX", this.YOffsetX.ToString()) +
                            XML.ValueString("IsDoubleStave", this.IsDoubleStave.ToString()) +
                            XML.ValueString("ReinforcementElementPosition", this.ReinforcementElementPosition.ToString()) +
                            XML.ValueString("LayerX", LayerX.ToString()) +
                            XML.ValueString("LayerY", LayerY.ToString());
    }

    public void SetXMLValues(XmlNode xmlNode)
    {
      // A null node leaves every property as it was, including the constructor's layer values.
      if (xmlNode != null)
      {
        this.XDiameter = xmlNode.SelectSingleNode("XDiameter").GetAttributes("value", 0d);
        this.XDistanceyY = xmlNode.SelectSingleNode("XDistanceyY").GetAttributes("value", 0d);
        this.XOffsetY = xmlNode.SelectSingleNode("XOffsetY").GetAttributes("value", 0d);
        this.YDiameter = xmlNode.SelectSingleNode("YDiameter").GetAttributes("value", 0d);
        this.YDistanceyX = xmlNode.SelectSingleNode("YDistanceyX").GetAttributes("value", 0d);
        this.YOffsetX = xmlNode.SelectSingleNode("YOffsetX").GetAttributes("value", 0d);
        this.IsDoubleStave = xmlNode.SelectSingleNode("IsDoubleStave").GetAttributes("value", false);
        // The enum is read back by name, as ToString() wrote it in GetXMLValues, with the enum's
        // default value passed as the second argument.
        this.ReinforcementElementPosition = xmlNode.SelectSingleNode("ReinforcementElementPosition").ParseEnum<SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition>("value", default(SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition));
        this.LayerX = xmlNode.SelectSingleNode("LayerX").GetAttributes("value", 1);
        this.LayerY = xmlNode.SelectSingleNode("LayerY").GetAttributes("value", 2);
      }
    }
    #endregion
  }
}
