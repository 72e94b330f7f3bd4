using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.IO;
using System.Linq;
using System.Reflection;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.DependencyRules {
    /// <summary>
    /// Composes the dependency rules and their message providers that the program's assemblies
    /// export, hands them the position of the view controller, runs each rule whose triggers name
    /// a changed property of the position, and lists the messages of the visible providers.
    /// </summary>
    [Service]
    public class DependencyService : IDependencyService, IPositionProvider, SellaVia.Common.IView {
        private IViewController m_viewController;
        private CompositionContainer m_container;
        private List<Lazy<IDependencyRule, IDependencyRuleMeta>> m_rules = new List<Lazy<IDependencyRule, IDependencyRuleMeta>>();
        private List<IValidationMessageProvider> m_messageProviders = new List<IValidationMessageProvider>();
        private HDBPosition m_position;

        public event PropertyChangedEventHandler PropertyChanged;
        public event EventHandler Changed;

        /// <summary>
        /// The program folder: its assemblies that build on this one are searched for rules.
        /// </summary>
        public string RulesPath => AppDomain.CurrentDomain.BaseDirectory;

        public IEnumerable Rules => m_rules.Select(rule => rule.Value);

        public HDBPosition Position => m_position;

        public void OnApplicationServiceLoadFinished(IApplicationService sender) {
            var catalog = new AggregateCatalog();
            foreach (var assembly in RuleAssemblies()) {
                catalog.Catalogs.Add(new AssemblyCatalog(assembly));
            }
            m_container = new CompositionContainer(catalog);
            m_container.ComposeExportedValue<IPositionProvider>(CompositionPoints.PositionProvider, this);
            m_rules = m_container.GetExports<IDependencyRule, IDependencyRuleMeta>(ExtensionPoints.Rules).ToList();
            m_messageProviders = m_container.GetExportedValues<IValidationMessageProvider>(ExtensionPoints.MessageProviders).ToList();
            foreach (var provider in m_messageProviders) {
                provider.PropertyChanged += OnMessageProviderChanged;
            }

            m_viewController = (IViewController)sender.GetService(typeof(IViewController));
            if (m_viewController != null) {
                m_viewController.Attach(this);
                SetPosition(m_viewController.Model as HDBPosition);
            }
        }

        /// <summary>
        /// A new model of the view controller becomes the position of the rules; a changed property
        /// of the position runs the rules that it triggers.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e) {
            if (e.PropertyName == "IModel") {
                SetPosition(m_viewController.Model as HDBPosition);
            } else if (m_position != null) {
                foreach (var rule in m_rules.Where(r => r.Metadata.Triggers.Contains(e.PropertyName))) {
                    if (rule.Value.CanExecute(e)) {
                        rule.Value.Execute(e);
                    }
                }
            }
        }

        public IEnumerator<IValidationMessage> GetEnumerator() {
            return m_messageProviders.Where(provider => provider.IsVisible).Select(provider => provider.Message).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }

        public void Dispose() {
            m_viewController?.Detach(this);
            m_viewController = null;
            foreach (var provider in m_messageProviders) {
                provider.PropertyChanged -= OnMessageProviderChanged;
            }
            m_container?.Dispose();
            m_container = null;
        }

        private void SetPosition(HDBPosition position) {
            if (!ReferenceEquals(m_position, position)) {
                m_position = position;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Position)));
            }
        }

        private void OnMessageProviderChanged(object sender, PropertyChangedEventArgs e) {
            Changed?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// The assemblies of the program folder that build on this assembly, and this one.
        /// </summary>
        private IEnumerable<Assembly> RuleAssemblies() {
            var ownName = typeof(DependencyService).Assembly.GetName().Name;
            var result = new List<Assembly> { typeof(DependencyService).Assembly };
            foreach (var file in Directory.GetFiles(RulesPath, "*.dll")) {
                try {
                    var assembly = Assembly.LoadFrom(file);
                    if (assembly.GetReferencedAssemblies().Any(a => a.Name == ownName)) {
                        result.Add(assembly);
                    }
                } catch (Exception ex) when (ex is BadImageFormatException || ex is FileLoadException) {
                }
            }
            return result;
        }
    }
}
