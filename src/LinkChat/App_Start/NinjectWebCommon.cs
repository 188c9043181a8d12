/*
 * Hooks dependency injection into the LinkChat site. WebActivatorEx calls Start before the
 * application starts and Stop when it shuts down. Start registers Ninject's HTTP modules and then
 * builds the one kernel that the bootstrapper keeps.
 */
using System;
using System.Web;

using Microsoft.Web.Infrastructure.DynamicModuleHelper;

using Ninject;
using Ninject.Web.Common;
using FP.Models;

[assembly: WebActivatorEx.PreApplicationStartMethod(typeof(FP.App_Start.NinjectWebCommon), "Start")]
[assembly: WebActivatorEx.ApplicationShutdownMethodAttribute(typeof(FP.App_Start.NinjectWebCommon), "Stop")]

namespace FP.App_Start
{
    // Starts the kernel that creates HomeController with its repositories.
    public static class NinjectWebCommon
    {
        private static readonly Bootstrapper bootstrapper = new Bootstrapper();

        public static void Start()
        {
            DynamicModuleUtility.RegisterModule(typeof(OnePerRequestHttpModule));
            DynamicModuleUtility.RegisterModule(typeof(NinjectHttpModule));
            bootstrapper.Initialize(() =>
            {
                var kernel = new StandardKernel();
                // Bootstrapper holds its kernel statically, so this new Bootstrapper returns the
                // same kernel built here.
                kernel.Bind<Func<IKernel>>().ToMethod(ctx => () => new Bootstrapper().Kernel);
                kernel.Bind<IHttpModule>().To<HttpApplicationInitializationHttpModule>();
                // Transient bindings: each resolution makes a new repository, and each repository
                // call opens its own context.
                kernel.Bind<IUserRepository>().To<UserRepository>();
                kernel.Bind<IAdminRepository>().To<AdminRepository>();
                return kernel;
            });
        }

        public static void Stop()
        {
            bootstrapper.ShutDown();
        }
    }
}
