using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml;

namespace SellaVia.Data
{
    /// <summary>
    /// The data of a structure file: the project, the tree of components and positions under
    /// RootComponent, the selected element, the changed flag, and the file's XML.
    /// </summary>
    public abstract class StructureData : INotifyPropertyChanged
    {
        private readonly string m_version;
        private readonly string m_restorationFolder;
        private DataElement m_selectedElement;
        private bool m_changed;

        /// <param name="assembly">Holds the element types of the data (found by name when a file is read); its version is written to the file.</param>
        /// <param name="name">Names the folder of the restoration files; empty takes the assembly's name.</param>
        protected StructureData(Assembly assembly, string name)
        {
            DataElement.RegisterAssembly(assembly);
            m_version = assembly.GetName().Version.ToString();
            m_restorationFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                string.IsNullOrEmpty(name) ? assembly.GetName().Name : name, "Restoration");
            RootComponent = new StructureComponent { TreeChanged = OnTreeChanged };
            Project = new StructureProject { TreeChanged = OnTreeChanged };
            FileName = string.Empty;
            DefaultFileExtension = string.Empty;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>Raised with a <see cref="HandledEventArgs"/> before the user's selection moves; Handled keeps it.</summary>
        public event EventHandler SelectedElementChanging;

        public event EventHandler SelectedElementChanged;

        /// <summary>Raised when the selection moves to an element of another type.</summary>
        public event EventHandler SelectedElementTypeChanged;

        public StructureComponent RootComponent { get; }

        public StructureProject Project { get; private set; }

        public string FileName { get; set; }

        /// <summary>The extension of the data's own files, without the dot.</summary>
        public string DefaultFileExtension { get; set; }

        /// <summary>Converters of other file formats, by extension without the dot (upper case).</summary>
        public Dictionary<string, IFileXMLConverter> FileConverterList { get; } = new Dictionary<string, IFileXMLConverter>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Returns XML that is written after the data.</summary>
        public Func<string> AppendXMLString { get; set; }

        /// <summary>Reads back what AppendXMLString wrote, from the whole document.</summary>
        public Action<XmlDocument> ReadAppendXMLString { get; set; }

        /// <summary>Returns XML that is written into the HEADER.</summary>
        public Func<string> HeaderAppendXMLString { get; set; }

        public Action<XmlDocument> HeaderReadAppendXMLString { get; set; }

        /// <summary>While false, no event is raised; Update tells the listeners afterwards.</summary>
        public bool AllowingSendEvents { get; set; } = true;

        /// <summary>True while a new position is being added from the specification.</summary>
        public bool IsCreatingNewPosition { get; private set; }

        public virtual bool Changed
        {
            get { return m_changed; }
            set
            {
                if (m_changed != value)
                {
                    m_changed = value;
                    OnPropertyChanged("Changed");
                }
            }
        }

        /// <summary>
        /// The selected element. Set by the user: SelectedElementChanging is asked first.
        /// </summary>
        public DataElement SelectedElement
        {
            get { return m_selectedElement; }
            set
            {
                if (m_selectedElement == value)
                    return;
                var args = new HandledEventArgs();
                if (AllowingSendEvents)
                    SelectedElementChanging?.Invoke(this, args);
                if (!args.Handled)
                    Select(value);
            }
        }

        /// <summary>
        /// The component new elements go to: the selected component, the parent of the selected
        /// element, or the root.
        /// </summary>
        public StructureComponent CurrentComponent
        {
            get
            {
                if (m_selectedElement is StructureComponent component)
                    return component;
                return (m_selectedElement as StructureElement)?.Parent ?? RootComponent;
            }
        }

        /// <summary>
        /// The element of the current component with the given text, or null.
        /// </summary>
        public StructureElement CurrentComponentContains(string text)
        {
            return CurrentComponent.List.FirstOrDefault(e => e.Text == text);
        }

        /// <summary>
        /// Adds a copy of the element to the current component and returns the copy.
        /// </summary>
        public StructureElement AddElement(StructureElement element, bool doSelect = true)
        {
            if (element == null)
                return null;
            var copy = (StructureElement)element.Clone();
            CurrentComponent.List.Add(copy);
            if (doSelect)
                Select(copy);
            return copy;
        }

        /// <summary>
        /// Puts a copy of newElement in the place of oldElement and returns the copy; null when
        /// oldElement is not in the tree.
        /// </summary>
        public StructureElement ReplaceElement(StructureElement oldElement, StructureElement newElement, bool doSelect)
        {
            StructureComponent parent = oldElement?.Parent;
            int index = parent == null ? -1 : parent.List.IndexOf(oldElement);
            if (index < 0 || newElement == null)
                return null;
            var copy = (StructureElement)newElement.Clone();
            parent.List[index] = copy;
            if (doSelect || m_selectedElement == oldElement)
                Select(copy);
            return copy;
        }

        /// <summary>
        /// Adds a copy of the specification for new positions, numbered after the positions of the
        /// current component.
        /// </summary>
        public StructureElement AddNewPosition()
        {
            StructurePosition specification = StructureComponent.SpecificationForNewPosition;
            if (specification == null)
                return null;
            IsCreatingNewPosition = true;
            try
            {
                var position = (StructurePosition)specification.Clone();
                int number = CurrentComponent.List.OfType<StructurePosition>().Count() + 1;
                while (CurrentComponentContains(number.ToString()) != null)
                    number++;
                position.Text = number.ToString();
                return AddElement(position, true);
            }
            finally
            {
                IsCreatingNewPosition = false;
            }
        }

        /// <summary>
        /// Empties the data: new project, no elements, no file, not changed.
        /// </summary>
        public void Clear()
        {
            RootComponent.List.Clear();
            Project = new StructureProject { TreeChanged = OnTreeChanged };
            FileName = string.Empty;
            Select(null);
            Changed = false;
        }

        /// <summary>
        /// Tells the listeners that the data changed while events were off or behind their back.
        /// A selected element that left the tree is unselected.
        /// </summary>
        public void Update()
        {
            if (m_selectedElement is StructureElement element && !IsInTree(element))
                m_selectedElement = null;
            if (AllowingSendEvents)
            {
                OnPropertyChanged(string.Empty);
                SelectedElementChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public string GetDataXML(DataElement element)
        {
            return element == null ? string.Empty : element.GetXML();
        }

        /// <summary>
        /// The XML of the whole file.
        /// </summary>
        public string GetXML()
        {
            var sb = new StringBuilder();
            sb.Append("<DOCUMENT><HEADER><Version HDB=\"").Append(m_version).Append("\"/>");
            sb.Append(HeaderAppendXMLString?.Invoke());
            sb.Append("</HEADER><PROJECT>").Append(Project.GetXML()).Append("</PROJECT><DATA>");
            sb.Append(RootComponent.GetXML()).Append("</DATA>");
            sb.Append(AppendXMLString?.Invoke());
            sb.Append("</DOCUMENT>");
            return sb.ToString();
        }

        /// <summary>
        /// The converter a document of the own extension is read through; null reads it as it is.
        /// </summary>
        public virtual IFileXMLConverter GetFileConverter(XmlDocument xmlDoc)
        {
            return null;
        }

        public void Save(string fileName)
        {
            File.WriteAllText(fileName, GetXML(), Encoding.UTF8);
            FileName = fileName;
        }

        /// <summary>
        /// Reads a file: one of another extension through its converter, one of the own extension
        /// through GetFileConverter. The first position is selected.
        /// </summary>
        public void Load(string fileName)
        {
            ReadXML(ReadDocument(fileName));
            FileName = fileName;
        }

        /// <summary>
        /// Writes the data to a new restoration file, e.g. before the program goes down on an error.
        /// </summary>
        public void SaveRestoration()
        {
            Directory.CreateDirectory(m_restorationFolder);
            File.WriteAllText(Path.Combine(m_restorationFolder, DateTime.Now.ToString("yyyyMMdd_HHmmss_fff") + ".rst"), GetXML(), Encoding.UTF8);
        }

        /// <summary>
        /// The restoration files left, newest first.
        /// </summary>
        public string[] RestorationFiles
        {
            get
            {
                if (!Directory.Exists(m_restorationFolder))
                    return new string[0];
                return Directory.GetFiles(m_restorationFolder, "*.rst").OrderByDescending(f => f, StringComparer.Ordinal).ToArray();
            }
        }

        /// <summary>
        /// Reads a restoration file, which is then deleted; the data has no file name afterwards.
        /// </summary>
        public void LoadRestoration(string fileName)
        {
            var doc = new XmlDocument();
            doc.Load(fileName);
            ReadXML(doc);
            FileName = string.Empty;
            File.Delete(fileName);
        }

        protected void OnPropertyChanged(string propertyName)
        {
            if (AllowingSendEvents)
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private XmlDocument ReadDocument(string fileName)
        {
            var doc = new XmlDocument();
            IFileXMLConverter converter;
            string extension = Path.GetExtension(fileName).TrimStart('.');
            if (string.Equals(extension, DefaultFileExtension, StringComparison.OrdinalIgnoreCase)
                || !FileConverterList.TryGetValue(extension, out converter))
            {
                doc.Load(fileName);
                converter = GetFileConverter(doc);
            }
            if (converter != null)
            {
                if (!converter.Load(fileName))
                    throw new InvalidDataException(fileName);
                doc.LoadXml(converter.OuterXml);
            }
            return doc;
        }

        private void ReadXML(XmlDocument doc)
        {
            XmlElement root = doc.DocumentElement;
            XmlNode project = root.SelectSingleNode("PROJECT/StructureProject");
            XmlNode data = root.SelectSingleNode("DATA/StructureComponent");
            // A document of positions straight in its CALCULATION_LIST (as the Allplan exchange writes it).
            XmlNode list = root.SelectSingleNode("CALCULATION_LIST");
            if (data == null && list == null)
                throw new InvalidDataException(root.Name);
            bool allowing = AllowingSendEvents;
            AllowingSendEvents = false;
            try
            {
                Project = new StructureProject { TreeChanged = OnTreeChanged };
                if (project != null)
                    Project.ReadXML(project);
                if (data != null)
                    RootComponent.ReadXML(data);
                else
                    RootComponent.ReadElements(list);
                HeaderReadAppendXMLString?.Invoke(doc);
                ReadAppendXMLString?.Invoke(doc);
            }
            finally
            {
                AllowingSendEvents = allowing;
            }
            Select(FirstPosition(RootComponent));
            Changed = false;
        }

        /// <summary>
        /// Selects without asking SelectedElementChanging: the tree itself moves the selection.
        /// </summary>
        private void Select(DataElement element)
        {
            Type oldType = m_selectedElement?.GetType();
            m_selectedElement = element;
            if (!AllowingSendEvents)
                return;
            SelectedElementChanged?.Invoke(this, EventArgs.Empty);
            if (oldType != element?.GetType())
                SelectedElementTypeChanged?.Invoke(this, EventArgs.Empty);
        }

        private bool IsInTree(StructureElement element)
        {
            while (element.Parent != null)
                element = element.Parent;
            return element == RootComponent;
        }

        private static StructurePosition FirstPosition(StructureComponent component)
        {
            foreach (StructureElement element in component.List)
            {
                StructurePosition position = element as StructurePosition ?? (element is StructureComponent child ? FirstPosition(child) : null);
                if (position != null)
                    return position;
            }
            return null;
        }

        private void OnTreeChanged()
        {
            Changed = true;
        }
    }
}
