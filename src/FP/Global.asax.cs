/*
 * Starts the FP site's Web API, global MVC filters and routes. After each request's session state
 * is loaded, it gives an admin session a principal built from its stored Id.
 */
using System.Security.Principal;
using System.Web;
using System.Web.Http;
using System.Web.Mvc;
using System.Web.Routing;

namespace fp
{
    public class MvcApplication : HttpApplication
    {
        protected void Application_Start()
        {
            GlobalConfiguration.Configure(WebApiConfig.Register);
            FilterConfig.RegisterGlobalFilters(GlobalFilters.Filters);
            RouteTable.Routes.IgnoreRoute("{resource}.axd/{*pathInfo}");
            RouteTable.Routes.MapRoute(
                name: "Default",
                url: "{controller}/{action}/{id}",
                defaults: new { controller = "Home", action = "Index", id = UrlParameter.Optional }
            );
        }

        // The admin's sign-in puts his type in the session: his requests then carry the role "Admin".
        protected void Application_PostAcquireRequestState()
        {
            // Session is null where a handler has no session state, so it is checked first; any
            // other Type leaves Context.User as it was.
            if (Context.Session != null && (string)Context.Session["Type"] == "Admin")
            {
                Context.User = new GenericPrincipal(new GenericIdentity(Context.Session["Id"].ToString()), new[] { "Admin" });
            }
        }
    }
}
