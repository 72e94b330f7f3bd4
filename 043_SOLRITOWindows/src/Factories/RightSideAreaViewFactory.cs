/*
 * Provides the right-side area view by loading a factory whose assembly and class names come from
 * the application settings, then delegating MainControl to it.
 */
using System;
using System.Configuration;
using System.Reflection;
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows.Properties;

namespace SOLRITO.Windows.Factories
{
    public class RightSideAreaViewFactory : IViewAreaWPF
    {
        IViewAreaWPF viewArea;

        public RightSideAreaViewFactory()
        {
            try
            {
                viewArea = (IViewAreaWPF)(System.Activator.CreateInstance(
                    ConfigurationManager.AppSettings["RightAreaViewFactory.Assembly"],
                    ConfigurationManager.AppSettings["RightAreaViewFactory.Class"]).Unwrap());
            }
            catch (Exception)
            {
                // A load error, an unknown class or a type that is not IViewAreaWPF leaves the
                // area empty instead of stopping construction.
                viewArea = null;
            }
        }
        /// <summary>
        /// View領域を返す
        /// </summary>
        public System.Windows.FrameworkElement MainControl
        {
            get
            {
                // Callers get null when the configured factory could not be created.
                if (viewArea == null)
                    return null;
                return viewArea.MainControl;
            }
        }
    }
}
