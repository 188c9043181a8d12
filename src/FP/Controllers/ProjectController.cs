/*
 * Returns the project pages. The four room actions require a session id and redirect to sign-in
 * without one, while Index and Comments do no such check. Comments gives its view every user row.
 */
using fp.Models;
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace fp.Controllers
{
    public class ProjectController : Controller
    {
        // GET: Project
        public ActionResult Index()
        {
            return View();
        }

        public ActionResult living_room()
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            return View();
        }
        public ActionResult dining_room()
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            return View();
        }
        public ActionResult bathroom()
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            return View();
        }
        public ActionResult toned_bedroom()
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            return View();
        }

        public ActionResult Comments()
        {
            MyDatabaseEntities1 db = new MyDatabaseEntities1();


            // The whole Users table becomes the view model, and LivingRoomController.CommentsView
            // redirects here.
            return View(db.Users.ToList());
        }
    }
}
