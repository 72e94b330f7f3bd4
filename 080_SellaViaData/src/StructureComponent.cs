/*
 * Holds a component's comment and its list of child elements. GetXMLValues writes a Comment node
 * followed by an Elements node containing each child's own XML. SetXMLValues reads these back,
 * rebuilding the children through DataElement.Create. StructureElementList sets each added
 * element's Parent to this component, clears Parent on anything removed or replaced, and after
 * every change calls the owner's NotifyTreeChanged.
 */
using System.Collections.ObjectModel;
using System.Security;
using System.Text;
using System.Xml;

namespace SellaVia.Data
{
    /// <summary>
    /// A component: a named group of positions and further components.
    /// </summary>
    public class StructureComponent : StructureElement
    {
        private string m_comment = string.Empty;

        public StructureComponent()
        {
            // Giving the list this component as owner is what makes every element added through
            // List get this component as its Parent.
            List = new StructureElementList(this);
        }

        /// <summary>
        /// The position that a new position is copied from.
        /// </summary>
        public static StructurePosition SpecificationForNewPosition { get; set; }

        public StructureElementList List { get; }

        public string Comment
        {
            get { return m_comment; }
            set
            {
                if (m_comment != value)
                {
                    // Null is stored as an empty string, so the getter never returns null and the
                    // XML attribute is always written.
                    m_comment = value ?? string.Empty;
                    OnPropertyChanged("Comment");
                }
            }
        }

        public void Insert(int index, StructureElement element)
        {
            List.Insert(index, element);
        }

        public override string GetXMLValues()
        {
            var sb = new StringBuilder();
            // Escaping keeps quotes, ampersands and angle brackets in the comment from breaking
            // the attribute; SetXMLValues reads the value back unescaped through the XML parser.
            sb.Append("<Comment value=\"").Append(SecurityElement.Escape(Comment)).Append("\"/><Elements>");
            foreach (StructureElement element in List)
            {
                sb.Append(element.GetXML());
            }
            sb.Append("</Elements>");
            return sb.ToString();
        }

        public override void SetXMLValues(XmlNode xmlNode)
        {
            Comment = xmlNode.SelectSingleNode("Comment")?.Attributes?["value"]?.Value ?? string.Empty;
            ReadElements(xmlNode.SelectSingleNode("Elements"));
        }

        /// <summary>
        /// Puts the elements that the child nodes describe in the place of the list's elements.
        /// </summary>
        internal void ReadElements(XmlNode elements)
        {
            // Clearing first makes reading a replacement rather than an append, and a missing
            // Elements node leaves the component empty.
            List.Clear();
            if (elements == null)
                return;
            foreach (XmlNode child in elements.ChildNodes)
            {
                // Non-element nodes such as whitespace or comments, and nodes whose name matches
                // no known element type (Create returns null), are skipped without error.
                if (child.NodeType == XmlNodeType.Element && Create(child) is StructureElement element)
                    List.Add(element);
            }
        }
    }

    /// <summary>
    /// The elements of a component; an element put in gets the component as its parent.
    /// </summary>
    public class StructureElementList : Collection<StructureElement>
    {
        private readonly StructureComponent m_owner;

        internal StructureElementList(StructureComponent owner)
        {
            m_owner = owner;
        }

        protected override void InsertItem(int index, StructureElement item)
        {
            base.InsertItem(index, item);
            item.Parent = m_owner;
            m_owner.NotifyTreeChanged();
        }

        protected override void SetItem(int index, StructureElement item)
        {
            // The outgoing element's Parent is reset before the slot is overwritten, because
            // afterwards the list no longer reaches it.
            this[index].Parent = null;
            base.SetItem(index, item);
            item.Parent = m_owner;
            m_owner.NotifyTreeChanged();
        }

        protected override void RemoveItem(int index)
        {
            this[index].Parent = null;
            base.RemoveItem(index);
            m_owner.NotifyTreeChanged();
        }

        protected override void ClearItems()
        {
            // Parents are reset before the base clear, since once the items are gone they can no
            // longer be reached through the list.
            foreach (StructureElement item in this)
                item.Parent = null;
            base.ClearItems();
            m_owner.NotifyTreeChanged();
        }
    }
}
