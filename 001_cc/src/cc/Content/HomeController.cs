/*
 * Returns the Index view through MVC view lookup, with no model passed.
 */
using System;
using System.Web;
using System.Web.Mvc;

namespace CC.Content
{
    public class HomeController : Controller
    {
        // GET: Home
        public ActionResult Index()
        {
            return View();
        }
    }
}
