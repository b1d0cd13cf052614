using System;
using System.Linq;
using Unity;
using Unity.Injection;
using Unity.Lifetime;
using Unity.Policy;
using Unity.Resolution;

namespace ixdeMex.Launcher.Desktop
{
    /// <summary>
    /// Helpers on IUnityContainer for sharing one instance across two interfaces and for wrapping
    /// an existing registration in a decorator.
    /// </summary>
    internal static class IUnityContainerExtensions
    {
        /// <summary>
        /// Registers TConcreteType as a container singleton and maps both interfaces to it, so
        /// resolving either interface returns the same object. A null or empty name gives a
        /// default, unnamed mapping.
        /// </summary>
        public static IUnityContainer RegisterSharedInstance<TInterface1, TInterface2, TConcreteType>(
            this IUnityContainer container,
            string namedInstance1 = null,
            string namedInstance2 = null)
        {
            // Register the singleton instance
            container.RegisterType<TConcreteType>(new ContainerControlledLifetimeManager());

            // Map all supplied types to that constructor instance
            if (String.IsNullOrEmpty(namedInstance1))
            {
                container.RegisterFactory<TInterface1>(x => x.Resolve<TConcreteType>());
            }
            else
            {
                container.RegisterFactory<TInterface1>(namedInstance1, x => x.Resolve<TConcreteType>());
            }

            if (String.IsNullOrEmpty(namedInstance2))
            {
                container.RegisterFactory<TInterface2>(x => x.Resolve<TConcreteType>());
            }
            else
            {
                container.RegisterFactory<TInterface2>(namedInstance2, x => x.Resolve<TConcreteType>());
            }

            return container;
        }

        public static IUnityContainer Decorate<TInterface, TDecorator>(this IUnityContainer container,
            params InjectionMember[] injectionMembers) where TDecorator : class, TInterface
        {
            return Decorate<TInterface, TDecorator>(container, null, injectionMembers);
        }

        public static IUnityContainer Decorate<TInterface, TDecorator>(this IUnityContainer container,
            ITypeLifetimeManager lifetimeManager, params InjectionMember[] injectionMembers) where TDecorator : class, TInterface
        {
            // Get the existing registration
            // Locate the last registration (last in, first served)
            IContainerRegistration existingRegistrations = container.Registrations.LastOrDefault(r => r.RegisteredType == typeof(TInterface));

            // Decorating requires an earlier registration of TInterface to wrap.
            if (existingRegistrations == null)
                throw new ArgumentException($"No existing registration found for the type {typeof(TInterface)}");

            // Store the type for re-mapping
            Type existing = existingRegistrations.MappedToType;

            // Unique name for the decorator registration
            string uniqueId = Guid.NewGuid().ToString();

            // Unity 5 keeps a lifetime on the registration, not on the mapped type, and the default
            // registration is replaced below; so it is kept under uniqueId with a lifetime of its
            // kind. An earlier Decorate left its chain under a name of its own, resolved as it is.
            string innerName = existingRegistrations.Name ?? uniqueId;
            if (existingRegistrations.Name == null)
                container.RegisterType(typeof(TInterface), existing, uniqueId, (ITypeLifetimeManager)((ITypeLifetimeManager)existingRegistrations.LifetimeManager).CreateLifetimePolicy());

            // Register decorated type as intended
            if (lifetimeManager != null)
            {
                // The lifetime manager, when given, applies to the named decorator registration.
                // The default mapping below is a factory that resolves it.
                container.RegisterType<TDecorator>(uniqueId, lifetimeManager, injectionMembers);
            }
            else
            {
                container.RegisterType<TDecorator>(uniqueId, injectionMembers);
            }

            // Redirect the original to the decorated type using a factory.
            // Note we now have a new default registration that resolves the chain, registered last
            // under chainId so that a later Decorate wraps it, and named registrations (for uniqueId)
            string chainId = Guid.NewGuid().ToString();
            container.RegisterFactory<TInterface>((c, t, sName) => c.Resolve<TInterface>(chainId));
            container.RegisterFactory<TInterface>(chainId, (c, t, sName) =>
            {
                // Resolve the existing TInterface
                object inner = container.Resolve<TInterface>(innerName);

                // Resolve the decorated type, injecting the existing TInterface
                return c.Resolve<TDecorator>(uniqueId, new DependencyOverride<TInterface>(inner));
            });

            // Returns the container so that calls can be chained.
            return container;
        }
    }
}
