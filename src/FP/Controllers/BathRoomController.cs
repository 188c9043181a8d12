/*
 * Shows bathroom image galleries and lets a signed-in user comment on images, favourite them,
 * delete their own comments and see their wish list. The galleries filter Images by Category
 * "BathRoom" and by a Type of "Furniture" or "Interior", and pass the list to the view in ViewBag.
 * The user actions first check Session["Id"], which AccountController.login sets, and send the
 * visitor to sign-in when it is missing. Each action opens its own MyDatabaseEntities1 context.
 */
using fp.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace fp.Controllers
{
    public class BathRoomController : Controller
    {
        // GET: BathRoom
        public ActionResult Furniture()
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
          
            ViewBag.image = myDatabase.Images.Where(s=>s.Category == "BathRoom"&& s.Type == "Furniture").ToList();
            
            return View();
        }
        public ActionResult AddComment(Comment c)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            var md = new MyDatabaseEntities1();
            // This unboxing works only because login stores the user's Id as an int.
            int uid = (int)Session["Id"];
            string iid = Request["Iid"];
            string comm = Request["Comment"];
            // An absent Iid makes int.Parse throw ArgumentNullException and a non-numeric one
            // throws FormatException, and neither is caught in this action.
            c.Iid = int.Parse(iid);
            c.Uid = uid;
            // The comment text is read from Request["Comment"] and replaces anything model binding
            // put into c.UComment.
            c.UComment = comm;
            md.Comments.Add(c);
            md.SaveChanges();
            return Redirect("/Home/Index");
        }
        public ActionResult CommentsView()
        {
            return Redirect("/Project/Comments");
        }

        public ActionResult Interior()
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();

            ViewBag.image = myDatabase.Images.Where(s => s.Category == "BathRoom" && s.Type == "Interior").ToList();

            return View();


        }
        public ActionResult AddFavourite(Favoruite f)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            var md = new MyDatabaseEntities1();
            int uid = (int)Session["Id"];
            string iid = Request["Iid"];
            f.iid = int.Parse(iid);
            f.uid = uid;
            md.Favoruites.Add(f);
            md.SaveChanges();
            return Redirect("/Home/Index");
        }
        public ActionResult Delete1(int Id)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            int uid = (int)Session["Id"];
            var md = new MyDatabaseEntities1();
            Comment comment = null;
            try
            {
                // Matching on Uid as well as Id means only the signed-in user's own comments can
                // be removed. When nothing matches, First throws and the catch gives the same
                // redirect.
                comment = md.Comments.First(it => it.Id == Id && it.Uid == uid);
                md.Comments.Remove(comment);
                md.SaveChanges();
                return Redirect("/BathRoom/Furniture");
            }
            catch
            {
                return Redirect("/BathRoom/Furniture");
            }
        }
        public ActionResult WishList(Favoruite f)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            var md = new MyDatabaseEntities1();
            int uid = (int)Session["Id"];
            // Only the current user's favourites are loaded, into ViewBag.images.
            ViewBag.images = md.Favoruites.Where(x => x.uid == uid).ToList();
            return View();
        }
    }
}
