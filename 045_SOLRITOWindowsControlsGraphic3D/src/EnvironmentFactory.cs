/*
 * Builds service containers for the 3D control and constructs the view, its view model and any
 * extra registrations into them in a fixed order. EnvironmentParameter says what to construct and
 * under which service types. TypeRegistration checks at setup time that each type has the
 * constructor it will be built with, then creates instances by reflection and registers each one
 * under every listed type. The view is created before the view model, so the view model's
 * constructor can already resolve the view from the container it receives.
 */
using SOLRITO.Contracts;
using System;
using System.ComponentModel.Design;
using ASFrame.Extensions;
using SOLRITO.Windows.Controls.Graphic3D.Controls;
using SOLRITO.Windows.Controls.Graphic3D.ViewModel;

namespace SOLRITO.Windows.Controls.Graphic3D
{
    public static class EnvironmentFactory
    {
        /// <summary>
        /// Copies four services from the application service into a new container, then calls the
        /// IServiceProvider overload. The result is a second container that falls back to this one
        /// for lookups it cannot answer.
        /// </summary>
        public static IServiceContainer CreateEnvironment(this IApplicationService serviceContainer)
        {
            var container = new ServiceContainer();
            container.AddService(serviceContainer.GetService<IViewController>());
            container.AddService(serviceContainer.GetService<IMeasurementService>());
            container.AddService(serviceContainer.GetService<IFocusService>());
            container.AddService(serviceContainer.GetService<IGeometryService>());
            return CreateEnvironment(container);
        }

        public static IServiceContainer CreateEnvironment(this IServiceProvider serviceProvider, EnvironmentParameter parameter = null)
        {
            // A ServiceContainer given a parent passes service types it does not hold on to
            // serviceProvider.
            var container = new ServiceContainer(serviceProvider);
            container.InjectEnvironment(parameter);
            return container;
        }

        public static void InjectEnvironment(this IServiceContainer container, EnvironmentParameter parameter = null)
        {
            container.ThrowIfNull(nameof(container));

            // Null means the shared Default instance is used, so anything added to Default's
            // AdditionalRegistrations applies to every call that passes null.
            if (parameter == null)
                parameter = EnvironmentParameter.Default;

            var view = Register(parameter.ViewRegistration, container);
            // Built after the view is registered, so the view model, which receives the container
            // in its constructor, can already resolve UserControl or ILayoutProvider.
            var viewModel = Register(parameter.ViewModelRegistration, container);
            // Binds the view to the view model; both are the same instances the container now
            // returns.
            view.DataContext = viewModel;

            // Runs last, so these registrations can resolve the view and the view model. A type
            // already in the container makes ServiceContainer.AddService throw ArgumentException.
            foreach (var registration in parameter.AdditionalRegistrations)
                Register(registration, container);
        }

        private static T Register<T>(TypeRegistration<T> registration, IServiceContainer container)
        {
            // One instance is registered under every type in RegistrationTypes, so all of those
            // lookups return the same object.
            var service = registration.Create(container);
            foreach (var type in registration.RegistrationTypes)
                container.AddService(type, service);
            return service;
        }

        private static object Register(TypeRegistration registration, IServiceContainer container)
        {
            var service = registration.Create(container);
            foreach (var type in registration.RegistrationTypes)
                container.AddService(type, service);
            return service;
        }
    }

    /// <summary>
    /// Configuration dto for environment.
    /// </summary>
    public sealed class EnvironmentParameter : ICloneable
    {
        public static readonly EnvironmentParameter Default = new EnvironmentParameter();

        public EnvironmentParameter()
        {
            // Created with no arguments, so View3D must have a public parameterless constructor;
            // it can also be looked up as UserControl or ILayoutProvider.
            ViewRegistration = new TypeRegistration<View3D>(false);
            ViewRegistration.RegistrationTypes.Add(typeof(System.Windows.Controls.UserControl));
            ViewRegistration.RegistrationTypes.Add(typeof(ILayoutProvider));

            // Created with the provider passed to Create. It can be looked up by its own type and
            // as IRequestSource.
            ViewModelRegistration = new TypeRegistration<Graphic3DViewModel>();
            ViewModelRegistration.RegistrationTypes.Add(typeof(IRequestSource));

            AdditionalRegistrations = new System.Collections.Generic.List<TypeRegistration>();
        }

        public TypeRegistration<View3D> ViewRegistration { get; private set; }

        public TypeRegistration<Graphic3DViewModel> ViewModelRegistration { get; private set; }

        public System.Collections.Generic.List<TypeRegistration> AdditionalRegistrations { get; private set; }

        object ICloneable.Clone()
        {
            return Clone();
        }

        /// <summary>
        /// Copies references only: the clone shares the registration objects and the
        /// AdditionalRegistrations list with the original, so adding to either list changes both.
        /// Only reassigning a property, as WithViewModel does, separates them.
        /// </summary>
        public EnvironmentParameter Clone()
        {
            return new EnvironmentParameter()
            {
                ViewRegistration = this.ViewRegistration,
                ViewModelRegistration = this.ViewModelRegistration,
                AdditionalRegistrations = this.AdditionalRegistrations
            };
        }

        /// <summary>
        /// Constructs T while keeping the Graphic3DViewModel and IRequestSource lookups, so code
        /// asking for the base type gets the derived instance. The internal constructor leaves
        /// RegistrationTypes as [T, Graphic3DViewModel], then IRequestSource is added.
        /// </summary>
        public EnvironmentParameter WithViewModel<T>() where T : Graphic3DViewModel
        {
            var p = this.Clone();
            p.ViewModelRegistration = new TypeRegistration<Graphic3DViewModel>(typeof(T));
            p.ViewModelRegistration.RegistrationTypes.Add(typeof(IRequestSource));
            return p;
        }
    }

    public class TypeRegistration
    {
        private readonly bool m_withParameter;
        private readonly Type m_constructionType;
        private readonly System.Collections.Generic.List<Type> m_registrationTypes;

        /// <summary>
        /// Checks the constructor when the registration is made, so a missing one fails here and
        /// not later in Create. GetConstructor finds only public constructors, so a protected
        /// parameterless constructor does not satisfy the withParameter false check.
        /// </summary>
        public TypeRegistration(Type type, bool withParameter = true)
        {
            m_registrationTypes = new System.Collections.Generic.List<Type>();
            m_constructionType = type.ThrowIfNull(nameof(type));
            m_withParameter = withParameter;
            if (withParameter)
            {
                if (type.GetConstructor(new[] { typeof(IServiceProvider) }) == null)
                    throw new System.ArgumentException($"Der Typ '{type}' benötigt einen Constructor mit einem Parameter vom Typ {typeof(IServiceProvider)}.");
            }
            else
            {
                if (type.GetConstructor(new Type[] { }) == null)
                    throw new System.ArgumentException($"Der Typ '{type}' benötigt einen parameterlosen Constructor.");
            }
            // The construction type is always the first entry of RegistrationTypes.
            RegistrationTypes.Add(type);
        }

        public System.Collections.Generic.List<Type> RegistrationTypes => m_registrationTypes;

        public object Create(IServiceProvider serviceProvider)
        {
            // Passes the provider only when withParameter was set, which matches the constructor
            // checked when the registration was made.
            var parameters = m_withParameter ? new object[] { serviceProvider } : new object[] { };
            var instance = Activator.CreateInstance(m_constructionType, parameters);
            return instance;
        }
    }

    public sealed class TypeRegistration<T> : TypeRegistration
    {
        public TypeRegistration(bool withParameter = true) : base(typeof(T), withParameter)
        {
        }

        internal TypeRegistration(Type t, bool withParameter = true) : base(t, withParameter)
        {
            // t must be T or derive from it. With T as Graphic3DViewModel and t as a subclass,
            // RegistrationTypes ends up as [subclass, Graphic3DViewModel].
            if (typeof(T).IsAssignableFrom(t) == false)
                throw new System.ArgumentException($"Typ '{t}' muss ein Untertyp von Typ '{typeof(T)}' sein.");
            RegistrationTypes.Add(typeof(T));
        }

        /// <summary>
        /// Hides the base Create with a typed result. Calls made through a TypeRegistration
        /// reference still get object. The cast holds because the construction type was checked to
        /// be assignable to T.
        /// </summary>
        public new T Create(IServiceProvider serviceProvider)
        {
            return (T)base.Create(serviceProvider);
        }
    }
}
