/*
 * Handles sign-in, sign-out, sign-up and user-name checks. login passes the posted credentials to
 * the injected repository and branches on the returned user's Type. That decides which keys go
 * into the session and where the browser is sent. Other controllers read these keys, for example
 * BathRoomController casts Session["Id"] to int. CheckUserName and NewUser open their own
 * MyDatabaseEntities1 context instead of going through the repository.
 */
using fp.Models;
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace fp.Controllers
{
    public class AccountController : Controller
    {
        private IUserRepository repo;
        public AccountController(IUserRepository obj)
        {
            // Supplied by the Ninject binding in NinjectWebCommon, which maps IUserRepository to
            // UserRepository.
            repo = obj;
        }
        // GET: Account
        public ActionResult Index()
        {
            return View();
        }
        public ActionResult SignIn()
        {
            return View();
        }
        public ActionResult login(User u)
        {
            User u1 = repo.login(u);
            // A null result from the repository re-shows the sign-in view without setting anything
            // in the session.
            if (u1 == null)
            {
                return View("SignIn");
            }
            else if (u1.Type == "User")
            {
                Session["Id"] = u1.Id;
                Session["Name"] = u1.Name;
                Session["Image"] = u1.image;
                return Redirect("/Home/Projects");
            }
            else if (u1.Type == "Admin")
            {
                // Admins get a Type key in the session, but no Name key.
                Session["Id"] = u1.Id;
                Session["Image"] = u1.image;
                Session["Type"] = u1.Type;
                return Redirect("/Admin/Index");
            }
            else
            {
                // The comparisons are ordinal and case-sensitive, so a Type such as "admin" or an
                // empty string ends up here.
                return View("SignIn");
            }

        }
        public ActionResult logout()
        {
            Session["Id"] = null;
            // RemoveAll clears the keys for the rest of this request, and Abandon ends the session
            // once the request completes.
            Session.RemoveAll();
            Session.Abandon();
            return RedirectToAction("Index", "Home");
        }
        public JsonResult CheckUserName()
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
            var name = Request["Name"].ToString();

            try
            {
                // First throws when no user has this Name, and the catch turns that into false, so
                // true means the name is already taken.
                var user = myDatabase.Users.First(x => x.Name == name);
                return Json(true, JsonRequestBehavior.AllowGet);
            }
            catch
            {
                return Json(false, JsonRequestBehavior.AllowGet);
            }
        }
        public ActionResult SignUp()
        {
            return View();
        }
        public ActionResult NewUser(User u)
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();

            try
            {
                // Each uploaded file overwrites u.image, so with a.png and b.png both files are
                // saved but only b.png is recorded.
                for (int i = 0; i < Request.Files.Count; i++)
                {
                    var file = Request.Files[i];
                    u.image = System.IO.Path.GetFileName(file.FileName);
                    file.SaveAs(Server.MapPath("~/Files/" + u.image));
                }
                repo.NewUser(u);

                return Redirect("/Account/SignIn");
            }
            catch
            {
                // A failure while saving a file or inside repo.NewUser brings back the sign-up
                // form.
                return View("SignUp");
            }
        }
        public ActionResult Save()
        {
            return View("Index");
        }
    }
}
