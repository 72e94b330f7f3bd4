/*
 * Builds a per-view service container for the 3D control. The container holds a layout provider, a
 * Graphic3DViewModel that is also registered as IRequestSource, a Graphic3DController, and a
 * BindingCollection that ties the layout provider's Layout one-way to the controller's Layout. The
 * IApplicationService overload copies five application services into a fresh container and passes
 * it to the IServiceProvider overload. That overload creates a View3D with renderer settings from
 * IOptionsService and uses the passed provider as its parent. Each object is built with the
 * container only after the services above it are added, and the binding step comes last.
 */
using ASFrame.Bindings.Storage;
using ASFrame.Extensions;
using devDept.Eyeshot;
using SOLRITO.Contracts;
using SOLRITO.Windows.Controls.Graphic3D.Controller;
using SOLRITO.Windows.Controls.Graphic3D.Controls;
using SOLRITO.Windows.Controls.Graphic3D.ViewModel;
using System;
using System.ComponentModel.Design;
using System.Linq;

namespace SOLRITO.Windows.Controls.Graphic3D.Factories
{
    /// <summary>
    /// Factory für das Erstellen von Umgebungen.
    /// </summary>
    internal static class EnvironmentFactory
    {
        /// <summary>
        /// Gibt eine 3D Umgebung zurück.
        /// </summary>
        /// <param name="layoutProvider">Zu verwendendes 3D Layout.</param>
        [Obsolete("Nur zum Aufruf in View3D")]
        public static IServiceProvider GetEnvironment(ILayoutProvider layoutProvider)
        {
            // Unlike the other overloads, no View3D is created here; the given provider is
            // registered as it is.
            layoutProvider.ThrowIfNull("layoutProvider");
            ServiceContainer sc = new ServiceContainer();
            sc.AddService<ILayoutProvider>(layoutProvider);
            Graphic3DViewModel viewModel = new Graphic3DViewModel(sc);
            sc.AddService<Graphic3DViewModel>(viewModel);
            sc.AddService<IRequestSource>(viewModel);
            Graphic3DController graphicController = new Graphic3DController(sc);

            sc.AddService<Graphic3DController>(graphicController);

            BindingCollection bindingStorage = CreateBindingStorage(sc);
            sc.AddService<BindingCollection>(bindingStorage);
            return sc;
        }
        /// <summary>
        /// Gibt eine 3D Umgebung zurück.
        /// </summary>
        /// <param name="serviceContainer">Zu verwendende Anwendungsdienste.</param>
        public static IServiceContainer GetEnvironment(IApplicationService serviceContainer)
        {
            ServiceContainer sc = new ServiceContainer();
            // Only these five services are copied, so nothing else the application service offers
            // is reachable from the returned container.
            sc.AddService(serviceContainer.GetService<IViewController>());
            sc.AddService(serviceContainer.GetService<IMeasurementService>());
            sc.AddService(serviceContainer.GetService<IFocusService>());
            sc.AddService(serviceContainer.GetService<IGeometryService>());
            sc.AddService(serviceContainer.GetService<IOptionsService>());
            return GetEnvironment((IServiceProvider)sc);
        }

        public static IServiceContainer GetEnvironment(IServiceProvider serviceProvider)
        {
            // The passed provider becomes the parent, so lookups not found here, such as
            // IOptionsService, fall through to it.
            ServiceContainer sc = new ServiceContainer(serviceProvider);
            View3D layout = new View3D();
            var options3D = sc.GetService<IOptionsService>();
            layout.Layout.AskForDirect3DLevel9_3 = options3D.Options3D.AskForDirect3DLevel9_3.Value;
            // The stored number is cast to rendererType. Direct3D and OpenGL are taken over, while
            // Native and any value matching no listed member, for example an unknown integer, end
            // up as Native.
            switch ((rendererType)options3D.Options3D.RendererType.Value)
            {
                case rendererType.Direct3D:
                    layout.Layout.Renderer = rendererType.Direct3D;
                    break;
                case rendererType.OpenGL:
                    layout.Layout.Renderer = rendererType.OpenGL;
                    break;
                case rendererType.Native:
                default:
                    layout.Layout.Renderer = rendererType.Native;
                    break;
            }
            sc.AddService<View3D>(layout);
            sc.AddService<ILayoutProvider>(layout);
            Graphic3DViewModel viewModel = new Graphic3DViewModel(sc);
            // The view model becomes the WPF DataContext of the new View3D.
            layout.DataContext = viewModel;
            sc.AddService<Graphic3DViewModel>(viewModel);
            sc.AddService<IRequestSource>(viewModel);
            Graphic3DController graphicController = new Graphic3DController(sc);
            sc.AddService<Graphic3DController>(graphicController);

            // This must run last, because it resolves ILayoutProvider and Graphic3DController from
            // the container.
            BindingCollection bindingStorage = CreateBindingStorage(sc);
            sc.AddService<BindingCollection>(bindingStorage);
            return sc;
        }

        private static BindingCollection CreateBindingStorage(IServiceProvider serviceProvider)
        {
            serviceProvider.ThrowIfNull("serviceProvider");

            BindingCollection collection = new BindingCollection();
            ILayoutProvider layoutProvider = serviceProvider.GetService<ILayoutProvider>();
            Graphic3DController graphicController = serviceProvider.GetService<Graphic3DController>();

            collection.AddOneWay(() => layoutProvider.Layout, () => graphicController.Layout, null);
            // The collection is new, so Last() is the single binding just added, and
            // ForceTargetUpdate is called on it.
            collection.Last().ForceTargetUpdate();
            return collection;
        }

    }
}
