/*
 * Serves the bedroom gallery pages and the per-image actions behind them. Furniture and Interior
 * load every image row with Category "BedRoom" and the matching Type into ViewBag.image for the
 * view. AddComment, AddFavourite, Delete1 and WishList first require Session["Id"], the signed-in
 * user's key, and otherwise redirect to /Account/SignIn. Each action opens its own
 * MyDatabaseEntities1 context and ends in a view or a fixed redirect.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using fp.Models;

namespace fp.Controllers
{
    public class BedRoomController : Controller
    {
       
        public ActionResult Furniture()
        {
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            // ToList runs the query here, so the view receives a filled list rather than a
            // deferred query.
            ViewBag.image = (db.Images.Where(s => s.Category == "BedRoom" && s.Type == "Furniture")).ToList();
            return View();
        }

        public ActionResult AddComment(Comment c)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
           
                int Id = (int)(Session["Id"]);
                // The image key comes from the raw request field Iid rather than the bound model;
                // int.Parse throws if it is absent or not a number, and then nothing is saved.
                string ImageId = Request["Iid"];
               
                string UserComment = Request["Comment"];
                
                
                c.Iid = int.Parse(ImageId);
                // Uid is taken from the session, so any Uid value bound from the posted form is
                // overwritten.
                c.Uid = Id;
                c.UComment = UserComment;
                db.Comments.Add(c);
                db.SaveChanges();
                
               
          
            return Redirect("/Home/Index");
        }



        public ActionResult CommentsView()
        {
                return Redirect("/Project/Comments");
            
            
        }

        public ActionResult Interior()
        {
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            ViewBag.image = (db.Images.Where(s => s.Category == "BedRoom" && s.Type=="Interior")).ToList();
            return View();
        }

        public ActionResult AddFavourite(Favoruite f)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            int Id = (int)(Session["Id"]);
            string ImageId = Request["Iid"];
           
            f.iid = int.Parse(ImageId);
            f.uid = Id;
            db.Favoruites.Add(f);
            db.SaveChanges();
            return Redirect("/Home/Index");
        }

        public ActionResult Delete1(int Id)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }

            int uid = (int)Session["Id"];
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            Comment img = null;
            try
            {
                // First throws when no comment has this Id and also belongs to the signed-in user,
                // so a comment owned by someone else is never removed; the catch sends the user to
                // the same page as a successful delete.
                img = db.Comments.First(it => it.Id == Id && it.Uid == uid);
                db.Comments.Remove(img);
                db.SaveChanges();
            
                return Redirect("/BedRoom/Furniture");

            }
            catch
            {
                return Redirect("/BedRoom/Furniture");
            }
        }

        public ActionResult WishList(Favoruite f)
        {
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            MyDatabaseEntities1 db = new MyDatabaseEntities1();
            int id = (int)(Session["Id"]);
            // Only favourites whose uid matches the session user are listed; the bound parameter f
            // is not read.
            ViewBag.images=(db.Favoruites.Where(x => x.uid == id)).ToList();
            return View();
        }
    }
}
