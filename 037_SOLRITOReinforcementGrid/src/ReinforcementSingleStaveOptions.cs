/*
 * Holds the settings for a set of single staves: the number of bars, their diameter, spacing,
 * direction and position, a double-stave flag and the element position. GetXMLValues writes these
 * seven values by name, and SetXMLValues reads the same names back. There are no layer properties
 * and no constructor, so a new instance starts with every number at zero and the flag false.
 */
namespace SOLRITO.ReinforcementGrid
{
  using SOLRITO.ReinforcementGrid.Ressource;
  using SellaVia;
  using SellaVia.Data;
  using System;
  using System.Xml;

  [Serializable()]
  internal class ReinforcementSingleStaveOptions : SOLRITO.Contracts.IReinforcementGridSingleStaveOptions
  {
    #region IReinforcementGridSingleStave Members

    /// <summary>
    /// Zero on a new instance, because no constructor sets it, while SetXMLValues passes 1 as its
    /// second argument when reading.
    /// </summary>
    public int Count { get; set; }

    public double Diameter { get; set; }

    public double Direction { get; set; }

    public double Distance { get; set; }

    public bool IsDoubleStave { get; set; }

    public double Position { get; set; }

    public SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition ReinforcementElementPosition { get; set; }

    #endregion

    #region IReinforcementGridElementOptions Members

    public string ElementType
    {
      get { return "Single Staves"; }
    }

    public string ElementType_Description
    {
      // Example: Count 4, Diameter 12 and Distance 100 give the resource text followed by ": 4 x
      // ø12-100 ", with the trailing space that the format string keeps.
      get { return string.Format("{0}: {1} x ø{2}-{3} ", ReinforcementGrid.SingleStaves, this.Count, this.Diameter, this.Distance); }
    }

    #endregion

    #region IDataXMLValues Members

    /// <summary>
    /// Entries follow the order of the interface properties above; the double values format with
    /// the current culture.
    /// </summary>
    public string GetXMLValues()
    {
      return string.Empty + XML.ValueString("Count", this.Count.ToString()) +
                            XML.ValueString("Diameter", this.Diameter.ToString()) +
                            XML.ValueString("Direction", this.Direction.ToString()) +
                            XML.ValueString("Distance", this.Distance.ToString()) +
                            XML.ValueString("IsDoubleStave", this.IsDoubleStave.ToString()) +
                            XML.ValueString("Position", this.Position.ToString()) +
                            XML.ValueString("ReinforcementElementPosition", this.ReinforcementElementPosition.ToString());
    }

    public void SetXMLValues(XmlNode xmlNode)
    {
      // A null node leaves all seven properties unchanged.
      if (xmlNode != null)
      {
        this.Count = xmlNode.SelectSingleNode("Count").GetAttributes("value", 1);
        this.Diameter = xmlNode.SelectSingleNode("Diameter").GetAttributes("value", 0d);
        this.Direction = xmlNode.SelectSingleNode("Direction").GetAttributes("value", 0d);
        this.Distance = xmlNode.SelectSingleNode("Distance").GetAttributes("value", 0d);
        this.IsDoubleStave = xmlNode.SelectSingleNode("IsDoubleStave").GetAttributes("value", false);
        this.Position = xmlNode.SelectSingleNode("Position").GetAttributes("value", 0d);
        this.ReinforcementElementPosition = xmlNode.SelectSingleNode("ReinforcementElementPosition").ParseEnum<SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition>("value", default(SOLRITO.Contracts.EnumDictionary.ReinforcementElementPosition));
      }
    }
    #endregion
  }
}
