/*
 * Handles sign-in, registration and a few static pages. DoSignin first compares the posted
 * credentials with the first AdminWeb row and sends a match to /Admin/Index. Otherwise it asks the
 * injected user repository, copies the found user's fields into session and redirects to
 * /User/StartOfSession. AddUser and CheckUserName both look users up by Email: AddUser to refuse a
 * duplicate, CheckUserName to answer an availability check as JSON.
 */
using FP.Models;
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace FP.Controllers
{
    public class HomeController : Controller
    {
        private IUserRepository UserRepo;
        private IAdminRepository AdminRepo;
        /// <summary>
        /// The two repositories arrive only through this constructor, so the controller factory
        /// must be able to supply them; there is no parameterless constructor.
        /// </summary>
        public HomeController(IUserRepository refUser, IAdminRepository refAdmin)
        {
            UserRepo = refUser;
            AdminRepo = refAdmin;
        }
        public ActionResult Index()
        {
            // Index renders the SignIn view, making sign-in the landing page.
            return View("SignIn");
        }
        public ActionResult SignIn()
        {
            return View(); 
        }
        [HttpPost]
        [ValidateAntiForgeryToken]
        public ActionResult DoSignin(LoginUser obj)
        {
            if (ModelState.IsValid)
            {
                LinkChatDbEntities dbObj = new LinkChatDbEntities();

                var list = dbObj.AdminWebs.ToList();
                // First throws if AdminWeb has no rows, so sign-in needs at least one admin row;
                // later rows are never compared.
                AdminWeb admin = list.First();
                if (obj.Email.Equals(admin.EMAIL) && obj.Password.Equals(admin.PASSWORD))
                {
                    Session["EMAIL"] = admin.EMAIL;
                    return Redirect("/Admin/Index");
                }

                User userObj = null;
                
                try
                {
                    // Any exception from the repository is caught and leaves userObj null, so it
                    // is handled exactly like wrong credentials.
                    userObj= UserRepo.SearchForSignIn(obj.Email, obj.Password);
                }
                catch (Exception)
                {
                }                

               
                
                if (userObj != null)
                {
                    Session["FName"] = userObj.FName;
                    Session["LName"] = userObj.LName;
                    Session["UID"] = userObj.UID;
                    Session["Email"] = userObj.Email;
                    Session["Password"] = userObj.Password;
                    Session["City"] = userObj.City;
                    Session["RDate"] = userObj.RDate;
                    return Redirect("/User/StartOfSession");
                }
                else
                {
                    return View("SignIn");
                }
            }
            else
            {
                return View("SignIn");
            }
        }
        public JsonResult CheckUserName()
        {
            string UserName = Request["UserName"];
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
           
            User obj = null;
            try
            {
                // First throws when no user has this Email; the catch leaves obj null, so the JSON
                // answer is true only when the name is already taken.
                obj = dbObj.Users.First(u => (u.Email.Equals(UserName)));
            }
            catch (Exception e) { }
            bool flag = false;
            if (obj != null)
            {
                flag = true;
            }
            return Json(flag, JsonRequestBehavior.AllowGet);
        }
        public ActionResult About()
        {
            AdminWeb obj = AdminRepo.GetAdminData();
            ViewBag.Words = obj.ABOUT;
            return View();
        }
        public ActionResult Contact()
        {
            return View();
        }
        
        public ActionResult Register()
        {
            return View();
        }
        
        public ActionResult AddUser(User obj)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();

            //VERIFYING IF THIS EMAIL ALREADY EXISTS

            User temp = null;
            try
            {
                temp = dbObj.Users.First(u => (u.Email.Equals(obj.Email)));
            }
            catch (Exception e) { }

            
           
            if (temp == null)
            {
                // The registration date is set on the server at insert time, replacing any bound
                // value.
                obj.RDate = DateTime.Now;       
                dbObj.Users.Add(obj);
                dbObj.SaveChanges();
                

            }
            else
            {
                return View("Register");
            }
            
            return View("SignIn");


        }
        public void saveAPicAgainstThisUser()
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            // ToList loads every user and Last takes the final row in the order returned; its UID
            // plus one names the file, so a last UID of 7 copies fk.png to DPs/8.jpg, overwriting
            // any existing file.
            User obj = dbObj.Users.ToList().Last();
            int id = ++obj.UID;
            String source= "~/Content/Images/fk.png";
            String dest = "~/Content/Images/DPs/"+id.ToString()+".jpg";
            System.IO.File.Copy(Server.MapPath(source), Server.MapPath(dest), true);
        }
    }
}
