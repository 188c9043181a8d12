/*
 * MVC controller that serves the Index, About and Contact pages, saves a submitted contact form as
 * a new Contact row, and shows Projects only when the session holds an Id.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Mvc;
using fp.Models;

namespace fp.Controllers
{
    public class HomeController : Controller
    {
        
        public ActionResult Index()
        {
            return View();
        }
        public ActionResult About()
        {
            return View();
        }

        public ActionResult Contact()
        {
            return View();
        }
        public ActionResult ContactUser(string name, string phone_number,string email,string comment)
        {
            

            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            Contact c = new Contact();
            c.Name = name;
            c.PhoneNumber = phone_number;
            c.Email = email;
            c.Comment = comment;
            db.Contacts.Add(c);
            // Add only stages the Contact; SaveChanges writes it before the redirect to the home
            // page.
            db.SaveChanges();



            return Redirect("/Home/Index");
        }

        public ActionResult Projects()
        {
            // Without an Id in session, visitors go to sign-in instead of seeing the view.
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            return View();
        }
    }
}
