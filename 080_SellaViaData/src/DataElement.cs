using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Security;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace SellaVia.Data
{
    /// <summary>
    /// An element of the data tree. It is written as an XML element named after its type, with its
    /// Text as attribute and its values (GetXMLValues) inside; Clone goes through that XML.
    /// </summary>
    public abstract class DataElement : INotifyPropertyChanged, IDataXMLValues, ICloneable
    {
        private static readonly List<Assembly> s_assemblies = new List<Assembly> { typeof(DataElement).Assembly };
        private static readonly Dictionary<string, Type> s_types = new Dictionary<string, Type>();
        private string m_text = string.Empty;

        public event PropertyChangedEventHandler PropertyChanged;

        public string Text
        {
            get { return m_text; }
            set
            {
                if (m_text != value)
                {
                    m_text = value ?? string.Empty;
                    OnPropertyChanged("Text");
                }
            }
        }

        /// <summary>
        /// The name by which an element is found in its component.
        /// </summary>
        public string Position
        {
            get { return Text; }
        }

        /// <summary>
        /// Tells the tree above this element that something in it changed.
        /// </summary>
        internal Action TreeChanged { get; set; }

        public virtual string GetXMLValues()
        {
            return string.Empty;
        }

        public virtual void SetXMLValues(XmlNode xmlNode)
        {
        }

        public string GetXML()
        {
            string name = GetType().Name;
            var sb = new StringBuilder();
            sb.Append('<').Append(name).Append(" Text=\"").Append(SecurityElement.Escape(Text)).Append("\">");
            sb.Append(GetXMLValues());
            sb.Append("</").Append(name).Append('>');
            return sb.ToString();
        }

        public void ReadXML(XmlNode node)
        {
            Text = node.Attributes?["Text"]?.Value ?? string.Empty;
            SetXMLValues(node);
        }

        public virtual object Clone()
        {
            var copy = (DataElement)Activator.CreateInstance(GetType(), true);
            copy.ReadXML(ToNode(GetXML()));
            return copy;
        }

        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
            NotifyTreeChanged();
        }

        internal virtual void NotifyTreeChanged()
        {
            TreeChanged?.Invoke();
        }

        /// <summary>
        /// Element types are looked up by name in this library and in the assemblies of the data.
        /// </summary>
        internal static void RegisterAssembly(Assembly assembly)
        {
            lock (s_assemblies)
            {
                if (assembly != null && !s_assemblies.Contains(assembly))
                    s_assemblies.Add(assembly);
            }
        }

        /// <summary>
        /// Creates the element that an XML node describes; null for a node of no known element type.
        /// </summary>
        internal static DataElement Create(XmlNode node)
        {
            Type type;
            lock (s_assemblies)
            {
                if (!s_types.TryGetValue(node.Name, out type))
                {
                    type = s_assemblies.SelectMany(GetTypes)
                        .FirstOrDefault(t => !t.IsAbstract && typeof(DataElement).IsAssignableFrom(t)
                            && (t.Name == node.Name || t.GetCustomAttribute<XmlRootAttribute>(false)?.ElementName == node.Name));
                    if (type != null)
                        s_types.Add(node.Name, type);
                }
            }
            if (type == null)
                return null;
            var element = (DataElement)Activator.CreateInstance(type, true);
            element.ReadXML(node);
            return element;
        }

        internal static XmlNode ToNode(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.DocumentElement;
        }

        private static IEnumerable<Type> GetTypes(Assembly assembly)
        {
            try
            {
                return assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException e)
            {
                return e.Types.Where(t => t != null);
            }
        }
    }
}
