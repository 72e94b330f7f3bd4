using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;

using SellaVia.Common;
using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    /// <summary>
    /// The plug-ins of the program's assemblies: every class implementing IPlugIn with a public
    /// parameterless constructor, made once when the services are loaded. The menus list them by
    /// name, activate one on its click and deactivate all on close.
    /// </summary>
    [Service]
    public class PlugInService : IPlugInService
    {
        private readonly List<IPlugInProxy> m_list = new List<IPlugInProxy>();

        public List<IPlugInProxy> List => m_list;

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            m_list.Clear();
            string commonName = typeof(IPlugIn).Assembly.GetName().Name;
            var assemblies = AppDomain.CurrentDomain.GetAssemblies().Where(a => a.GetName().Name == commonName || a.GetReferencedAssemblies().Any(r => r.Name == commonName));
            foreach (var type in assemblies.SelectMany(LoadableTypes).OrderBy(t => t.FullName)) {
                if (IsPlugIn(type)) m_list.Add(new PlugInProxy((IPlugIn)Activator.CreateInstance(type)));
            }
        }

        public void Dispose()
        {
            m_list.Clear();
        }

        /// <summary>
        /// A type that cannot be loaded here (a WPF type under a runtime without WPF) is no plug-in.
        /// </summary>
        private static bool IsPlugIn(Type type)
        {
            try {
                return type.IsClass && !type.IsAbstract && typeof(IPlugIn).IsAssignableFrom(type) && type.GetConstructor(Type.EmptyTypes) != null;
            } catch (TypeLoadException) {
                return false;
            }
        }

        private static IEnumerable<Type> LoadableTypes(Assembly assembly)
        {
            try {
                return assembly.GetTypes();
            } catch (ReflectionTypeLoadException ex) {
                return ex.Types.Where(t => t != null);
            }
        }

        /// <summary>
        /// A plug-in named by its class; its menu image is a blank placeholder.
        /// </summary>
        private class PlugInProxy : IPlugInProxy
        {
            private Image m_image;

            public PlugInProxy(IPlugIn plugIn)
            {
                PlugIn = plugIn;
            }

            public IPlugIn PlugIn { get; }
            public string Id => PlugIn.GetType().FullName;
            public string Name => PlugIn.GetType().Name;
            public Image Image => m_image ?? (m_image = new Bitmap(16, 16));
        }
    }
}
