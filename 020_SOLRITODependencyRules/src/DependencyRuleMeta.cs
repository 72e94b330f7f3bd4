/*
 * Marks a rule class as an MEF export of IDependencyRule under the rules extension point, carrying
 * the names of the properties that trigger it as metadata.
 */
using System;
using System.ComponentModel.Composition;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Implementiert die Metadaten für eine <see cref="IDependencyRule"/>.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    [MetadataAttribute]
    public class DependencyRuleMeta : ExportAttribute, IDependencyRuleMeta {
        private readonly string[] m_triggers;

        public DependencyRuleMeta(params string[] triggers)
            : base(ExtensionPoints.Rules, typeof(IDependencyRule)) {
            // A null array is rejected, but an empty one is kept as a rule without triggers; the
            // array is stored as passed.
            if (triggers == null) {
                throw new ArgumentNullException("triggers");
            }
            m_triggers = triggers;
        }

        public string[] Triggers { get { return m_triggers; } }
    }
}
