// Stand-in for Ninject.Web.Common: one kernel for the application, made by Bootstrapper.Initialize and
// handed to MVC as its dependency resolver, so that controllers are created, with what their
// constructors ask for, by the real Ninject kernel; and the HTTP modules that App_Start registers and
// binds. No binding here is request-scoped and nothing is [Inject]ed, so those modules have no work:
// the kernel's per-request cache, the HttpApplication's injection and the start of the bound modules
// are left out.
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Mvc;
using Ninject;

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

    public class OnePerRequestHttpModule : IHttpModule
    {
        public void Init(HttpApplication context) { }

        public void Dispose() { }
    }

    public class NinjectHttpModule : IHttpModule
    {
        public void Init(HttpApplication context) { }

        public void Dispose() { }
    }

    public class HttpApplicationInitializationHttpModule : IHttpModule
    {
        public void Init(HttpApplication context) { }

        public void Dispose() { }
    }
}
