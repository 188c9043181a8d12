/*
 * Serves the living-room pages. Every action except CommentsView first checks Session["Id"] and
 * sends visitors without one to the sign-in page. Furniture and Interior load the matching images
 * into ViewBag.image. AddComment and AddFavourite take the image id from the request and the user
 * id from the session, save a row, then redirect. WishList lists the signed-in user's favourites,
 * and Delete1 removes a comment only when that user owns it. Each action opens its own database
 * context.
 */
using fp.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace fp.Controllers
{
    public class LivingRoomController : Controller
    {
        // GET: LivingRoom
        public ActionResult Index()
        {
            // Session["Id"] holds the signed-in user's id, and the (int) casts below depend on it
            // being stored as an int.
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            return View();

        }
        public ActionResult Furniture()
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            // ToList runs the query at once, so the view gets a finished list holding only rows
            // with Category "LivingRoom" and Type "Furniture".
            ViewBag.image = (from s in db.Images where s.Category == "LivingRoom" && s.Type == "Furniture" select s).ToList();
        



            return View();
         }
        public ActionResult AddComment(Comment c)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            int id = (int)Session["Id"];
            // Request["Iid"] searches query string, form, cookies and server variables in turn, so
            // a missing field gives null.
            String img = Request["Iid"];
            String UCom = Request["Comment"];
           


            // int.Parse throws when Iid is absent or not numeric, so nothing is saved in that
            // case.
            c.Iid = int.Parse(img);
            c.Uid = id;
            // The text is read from the raw "Comment" request field, which overwrites any value
            // the model binder put into UComment.
            c.UComment = UCom;
          



            db.Comments.Add(c);

            db.SaveChanges();
            return Redirect("/LivingRoom/Furniture");
        }
        public ActionResult AddFavourite(Favoruite f)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            int id = (int)Session["Id"];
            String img = Request["Iid"];
            



            f.iid = int.Parse(img);
            f.uid = id;




            db.Favoruites.Add(f);

            db.SaveChanges();
            return Redirect("/Home/Index");
        }
        public ActionResult CommentsView()
        {
            return Redirect("/Project/Comments");
        }
        public ActionResult WishList(Favoruite f)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            int id = (int)Session["Id"];
            // Only favourites whose uid matches the session id are listed.
            ViewBag.images = (from x in db.Favoruites where x.uid == id select x).ToList();
            return View();
        }

        public ActionResult Interior()
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            ViewBag.image = (from s in db.Images where s.Category == "LivingRoom" && s.Type == "Interior" select s).ToList();




            return View();
        }

        public ActionResult Delete1(int Id)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            int uid = (int)Session["Id"];
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            Comment com = null;
            try
            {
                // First throws when no comment has this id and belongs to the current user, and
                // the catch turns that into the same redirect, so another user's comment is left
                // untouched.
                com = db.Comments.First(it => it.Id == Id && it.Uid == uid);
                db.Comments.Remove(com);
                db.SaveChanges();
                return Redirect("/LivingRoom/Furniture");
            }
            catch
            {
                return Redirect("/LivingRoom/Furniture");
            }
        }




    }
}
