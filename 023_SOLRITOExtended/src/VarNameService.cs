using System.Collections.Generic;
using System.Xml.Linq;

using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    /// <summary>
    /// Gives the variable name and index shown for a property path of the position, such as
    /// "Slab.dm" (d with index m), from the table VarNames.xml shipped with this assembly. An
    /// unknown path gives null, which the callers handle.
    /// </summary>
    [Service]
    public class VarNameService : IVarNameService
    {
        private readonly Dictionary<string, IVarNameWrapper> m_items = new Dictionary<string, IVarNameWrapper>();
        private readonly List<IVarNameServiceListener> m_listeners = new List<IVarNameServiceListener>();

        public VarNameService()
        {
            using (var stream = typeof(VarNameService).Assembly.GetManifestResourceStream("SOLRITO.Extended.VarNames.xml")) {
                foreach (var item in XDocument.Load(stream).Root.Elements("VarName")) {
                    var wrapper = new VarNameWrapper((string)item.Attribute("property"), (string)item.Attribute("name"), (string)item.Attribute("index"));
                    m_items[wrapper.PropertyName] = wrapper;
                }
            }
        }

        public IVarNameWrapper this[string propertyName]
        {
            get
            {
                IVarNameWrapper item;
                if (propertyName != null && m_items.TryGetValue(propertyName, out item)) return item;
                return null;
            }
        }

        public void Attach(IVarNameServiceListener client)
        {
            if (!m_listeners.Contains(client)) m_listeners.Add(client);
        }

        public void Detach(IVarNameServiceListener client)
        {
            m_listeners.Remove(client);
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
            m_listeners.Clear();
        }

        /// <summary>
        /// Shown as name and index written together, e.g. "VEd".
        /// </summary>
        private class VarNameWrapper : IVarNameWrapper
        {
            public VarNameWrapper(string propertyName, string name, string index)
            {
                PropertyName = propertyName;
                Name = name;
                Index = index ?? string.Empty;
            }

            public string PropertyName { get; }
            public string Name { get; }
            public string Index { get; }

            public override string ToString()
            {
                return Name + Index;
            }
        }
    }
}
