/*
 * Maps the Web API route api/{controller}/{id}, with id optional, so both api/values and
 * api/values/5 reach the same controller.
 */
using System.Net.Http;
using System.Net.Http.Headers;
using System.Web.Http;

namespace CC
{
    public static class WebApiConfig
    {
        public static void Register(HttpConfiguration config)
        {
            config.Routes.MapHttpRoute(
                name: "DefaultApi",
                routeTemplate: "api/{controller}/{id}",
                defaults: new { id = RouteParameter.Optional }
            );
        }
    }
}
