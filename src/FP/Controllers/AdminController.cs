/*
 * Admin pages for managing projects, furniture, interiors, images and users, stored through the
 * Entity Framework context MyDatabaseEntities1. Each action creates its own context, reads or
 * changes rows, calls SaveChanges, and then redirects or renders a view. Most actions carry the
 * Admin role check; Index instead relies on the session value "Id".
 */
using fp.Models;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace fp.Controllers
{
    public class AdminController : Controller
    {
        // GET: Admin
        public ActionResult Index()
        {
            // A missing session value "Id" sends the browser to the sign-in page; otherwise every
            // project is loaded into a list for the view.
            if (Session["Id"] == null)
            {
                return Redirect("/Account/SignIn");
            }
            else
            {
                MyDatabaseEntities1 md = new MyDatabaseEntities1();
                return View(md.Projects.ToList());
            }
        }
        [Authorize(Roles = "Admin")]

        public ActionResult Add()
        {
            return View();
        }
        [Authorize(Roles = "Admin")]
        public ActionResult AddProject(Project p)
        {
            // The model-bound Project is inserted as a new row and committed before redirecting,
            // so Index reloads the list including it.
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            md.Projects.Add(p);
            md.SaveChanges();
            return Redirect("/Admin/Index");
        }
        [Authorize(Roles = "Admin")]
        public ActionResult AddFurniture(Furniture f)
        {
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            md.Furnitures.Add(f);
            md.SaveChanges();
            return Redirect("/Admin/Index");
        }
        [Authorize(Roles = "Admin")]
        public ActionResult AddInterior(Interior i)
        {
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            md.Interiors.Add(i);
            md.SaveChanges();
            return Redirect("/Admin/Index");
        }
        [Authorize(Roles = "Admin")]

        public ActionResult Delete()
        {
            return View();
        }
        [Authorize(Roles = "Admin")]

        public ActionResult Update(int id)
        {
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            // First throws when no project has the given id, so an unknown id fails the request
            // rather than showing an empty form.
            var p = md.Projects.First(it => it.Id == id);
            return View(p);
        }
        [Authorize(Roles = "Admin")]
        public ActionResult  EditProject(Project p)
        {
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            // Marking the posted object as Modified attaches it and makes SaveChanges overwrite
            // the row with the same Id using all of the posted values.
            md.Entry(p).State = System.Data.Entity.EntityState.Modified;
            md.SaveChanges();
            // Renders the Index view directly with a freshly queried list instead of redirecting,
            // so the browser stays on the EditProject URL.
            return View("Index", md.Projects.ToList());

        }
        [Authorize(Roles = "Admin")]

        public ActionResult Delete1(int id)
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
            // The project is loaded into this context first because Remove needs a tracked entity;
            // an id with no match throws here.
            var project = myDatabase.Projects.First(it => it.Id == id);
            myDatabase.Projects.Remove(project);
            myDatabase.SaveChanges();
            return RedirectToAction("Index");
        }
        public ActionResult Search(Project p)
        {
            // No query runs; the bound Project is handed straight back to the view.
            return View(p);
        }
        [Authorize(Roles = "Admin")]

        public ActionResult AddType()
        {
            return View();
        }
        [Authorize(Roles = "Admin")]
        public ActionResult AddType1(Image p)
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
            myDatabase.Images.Add(p);
            myDatabase.SaveChanges();

            // Redirects to ViewType, which reloads all images including the one just added.
            return Redirect("/Admin/ViewType");

        }
        public ActionResult ViewType()
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
            return View(myDatabase.Images.ToList());
        }
        [Authorize(Roles = "Admin")]
        public ActionResult Delete2(int id)
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
            var img = myDatabase.Images.First(it => it.Id == id);
            myDatabase.Images.Remove(img);
            myDatabase.SaveChanges();
            return RedirectToAction("ViewType");
        }
        [Authorize(Roles = "Admin")]
        public ActionResult Delete3(int id)
        {
            var myDatabase = new fp.Models.MyDatabaseEntities1();
            // After the user row is deleted, control goes to DeleteUser, which renders its view
            // with no model.
            User user = myDatabase.Users.First(it => it.Id == id);
            myDatabase.Users.Remove(user);
            myDatabase.SaveChanges();
            return RedirectToAction("DeleteUser");
        }
        public ActionResult UpdateType(int id)
        {
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            var p = md.Images.First(it => it.Id == id);
            return View(p);
        }
        [Authorize(Roles = "Admin")]
        public ActionResult EditType(Image p)
        {
            MyDatabaseEntities1 md = new MyDatabaseEntities1();
            // Works like EditProject: the posted Image replaces the stored row with its Id, and
            // the ViewType view is rendered from a fresh list.
            md.Entry(p).State = System.Data.Entity.EntityState.Modified;
            md.SaveChanges();
            return View("ViewType", md.Images.ToList());
      
        }
        public ActionResult DeleteUser()
        {
            return View();
        }

    }
}
