using System.Xml;

namespace SellaVia.Data
{
    /// <summary>
    /// A part of the data that writes its values as XML text and reads them back from its node.
    /// </summary>
    public interface IDataXMLValues
    {
        string GetXMLValues();

        void SetXMLValues(XmlNode xmlNode);
    }

    /// <summary>
    /// Turns a file of another format into the XML of a structure file.
    /// </summary>
    public interface IFileXMLConverter
    {
        bool Load(string fileName);

        string OuterXml { get; }
    }

    /// <summary>
    /// Marks a service that takes part in the selection of the data elements.
    /// </summary>
    public interface IDataSelectedElementHandling
    {
    }

    /// <summary>
    /// The project of a structure file, as the page frame of a print shows it.
    /// </summary>
    public interface IStructureProject
    {
        string Text { get; }
    }

    /// <summary>
    /// Lets a handler of a changing selection keep the old selection.
    /// </summary>
    public class HandledEventArgs : System.EventArgs
    {
        public bool Handled { get; set; }
    }

    /// <summary>
    /// The state of a position's calculation.
    /// </summary>
    public enum PositionStatus
    {
        NotCalculated,
        Calculated,
        Overworked
    }
}
