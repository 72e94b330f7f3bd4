/*
 * Abstract base for element options that declares the element position, type name, description and
 * XML read and write members as abstract, so each derived class must supply all of them itself.
 */
namespace SOLRITO.ReinforcementGrid
{
  using SOLRITO.Contracts;
  using SOLRITO.Contracts.EnumDictionary;
  using SellaVia.Data;
  using System;
  using System.Xml;

  [Serializable()]
  public abstract class ReinforcementElementOptions : IReinforcementGridElementOptions
  {
    #region IReinforcementGridElementsOptions Members

    public abstract ReinforcementElementPosition ReinforcementElementPosition { get; set; }

    #endregion

    #region IReinforcementGridElementOptions Members

    public abstract string ElementType { get; }

    public abstract string ElementType_Description { get; }

    #endregion

    #region IDataXMLValues Members

    public abstract string GetXMLValues();

    public abstract void SetXMLValues(XmlNode xmlNode);

    #endregion
  }
}
