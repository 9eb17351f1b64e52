using System.Web.Http;
using System.Web.Mvc;
using System.Web.Routing;

namespace CC
{
    /// <summary>
    /// The site's start: registers the MVC route, the Web API route and the global filters.
    /// </summary>
    public class MvcApplication : System.Web.HttpApplication
    {
        protected void Application_Start()
        {
            // Web API's route goes first: the MVC route would take api/... too.
            WebApiConfig.Register(GlobalConfiguration.Configuration);
            FilterConfig.RegisterGlobalFilters(GlobalFilters.Filters);
            RouteTable.Routes.MapRoute(
                name: "Default",
                url: "{controller}/{action}/{id}",
                defaults: new { controller = "Home", action = "Index", id = UrlParameter.Optional }
            );
        }
    }
}
