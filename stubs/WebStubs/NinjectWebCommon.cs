// Stand-in for Ninject.Web.Common: one kernel for the application, made by Bootstrapper.Initialize and
// handed to MVC as its dependency resolver, so that controllers are created, with what their
// constructors ask for, by the real Ninject kernel; and the HTTP modules that App_Start registers.
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Mvc;
using Ninject;
using Ninject.Activation.Caching;

namespace Ninject.Web.Common
{
    public class Bootstrapper
    {
        private static IKernel kernel;

        public IKernel Kernel => kernel;

        public void Initialize(Func<IKernel> createKernelCallback)
        {
            kernel = createKernelCallback();
            DependencyResolver.SetResolver(new NinjectDependencyResolver(kernel));
        }

        public void ShutDown()
        {
            kernel?.Dispose();
            kernel = null;
        }
    }

    public class NinjectDependencyResolver : IDependencyResolver
    {
        private readonly IKernel kernel;

        public NinjectDependencyResolver(IKernel kernel)
        {
            this.kernel = kernel;
        }

        public object GetService(Type serviceType) => kernel.TryGet(serviceType);

        public IEnumerable<object> GetServices(Type serviceType) => kernel.GetAll(serviceType);
    }

    // Releases what the kernel keeps for one request when that request ends.
    public class OnePerRequestHttpModule : IHttpModule
    {
        public void Init(HttpApplication context)
        {
            context.EndRequest += (sender, e) =>
                new Bootstrapper().Kernel?.Components.Get<ICache>().Clear(((HttpApplication)sender).Context);
        }

        public void Dispose() { }
    }

    // Initializes every IHttpModule that the kernel binds.
    public class NinjectHttpModule : IHttpModule
    {
        private readonly List<IHttpModule> modules = new List<IHttpModule>();

        public void Init(HttpApplication context)
        {
            modules.AddRange(new Bootstrapper().Kernel.GetAll<IHttpModule>());
            modules.ForEach(m => m.Init(context));
        }

        public void Dispose() => modules.ForEach(m => m.Dispose());
    }

    // Injects the kernel's bindings into the HttpApplication.
    public class HttpApplicationInitializationHttpModule : IHttpModule
    {
        private readonly Func<IKernel> lazyKernel;

        public HttpApplicationInitializationHttpModule(Func<IKernel> lazyKernel)
        {
            this.lazyKernel = lazyKernel;
        }

        public void Init(HttpApplication context) => lazyKernel().Inject(context);

        public void Dispose() { }
    }
}
