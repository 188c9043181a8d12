using FP.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Mvc;

namespace FP.Controllers
{
    public class AdminController : Controller
    {
        public LinkChatDbEntities de = new LinkChatDbEntities();

        //This action method get called whenever someone open Admin Panel
        public ActionResult Index()
        {
            //Setting Admin website information in Session I.e we use session inside the controller...
            AdminWeb awtemp = de.AdminWebs.First();
            Session["ABOUT"] = awtemp.ABOUT;
            Session["EMAIL"] = awtemp.EMAIL;
            Session["LOGO"] = awtemp.LOGO;
            Session["PASSWORD"] = awtemp.PASSWORD;
            Session["THEME"] = awtemp.THEME;
            // Finish of setting Admin website information in Session

            ViewBag.Show = "YES";
            //Admin is login into their panel ye this view get called...

            return View();
        }
        //finish of the Index action method...

        //This action method get called whenever admin want to edit info like "About of this website"...

        public ActionResult EditWebInfo()
        {
            if (Session["EMAIL"] == null)
            {
                return Redirect("/Home/SignIn");

            }
            else
            {
                ViewBag.Show = "NO";

                return View();
            }
        }
        //finish of the EditWebInfo action method...

        //This action method gets called whenever admin is updating the About info of the website...
        public ActionResult UpdateWebInfoInDB(string UpdatedAbout)
        {
            AdminWeb awtemp = de.AdminWebs.First();
            awtemp.ABOUT = UpdatedAbout;
            de.Entry(awtemp).State = System.Data.Entity.EntityState.Modified;
            de.SaveChanges();

            return Redirect("/Admin/About");
        }
        //Finish of UpdateWebInfoInDB action method...

        //Whena admin update the logo of the website him request comes inside this action method...

        [HttpPost]
        public ActionResult SaveInDPLogo()
        {

            //Getting the file...
            for (int i = 0; i < Request.Files.Count; i++)
            {
                var FileFetched = Request.Files[i];
                FileFetched.SaveAs(Server.MapPath("/Content/Images/1a.jpg"));
            }
            //Finish of getting the file...

            return Redirect("/Admin/About");
        }
        //Finish of SaveInDPLogo Action Method

        //When an admin need to change the theme of the websfire....
        public ActionResult ChangeTheme()
        {
            if (Session["EMAIL"] == null)
            {
                return Redirect("/Home/SignIn");

            }
            else
            {
                ViewBag.Show = "YES";

                return View();
            }
        }
        //Finish of ChangeTheme Action Method...

        //When mthe admin save the changed theme from the webpage...
        [HttpPost]
        public ActionResult SaveInDPTheme()
        {
            //1) To get the theme from admin web page

            for (int i = 0; i < Request.Files.Count; i++)
            {
                var FileFetched = Request.Files[i];
                FileFetched.SaveAs(Server.MapPath("/Content/Images/fk.png"));
            }
            //Finish of Step-1


            return Redirect("/Admin/About");
        }
        //Finish of the SaveInDPTheme Action Method...

        //when admin navigate to  his profile web page
        public ActionResult About()
        {
            LinkChatDbEntities es = new LinkChatDbEntities();

            AdminWeb awbtemp = es.AdminWebs.ToList().First();
            ViewBag.Words = awbtemp.ABOUT;


            return View();
        }
        //Finish of About action method...

        //whenever admin want to change logo of sitem's website...
        public ActionResult ChangeLogo()
        {
            if (Session["EMAIL"] == null)
            {
                return Redirect("/Home/SignIn");

            }
            else
            {
                ViewBag.Show = "YES";

                return View();
            }
        }
        //Finish if ChangeLogo Action Method...

        //Whenever admin want to add a new user like him....
        public ActionResult AddNewUser()
        {
            if (Session["EMAIL"] == null)
            {
                return Redirect("/Home/SignIn");

            }
            else
            {
                ViewBag.Message = "Empty";
                ViewBag.Show = "YES";

                return View();
            }

        }
        //Finish of AddNewUser Action Method...

        //Whenever admni want to add a new user...
        public ActionResult AddUser(User obj)
        {
            User checking = null;
            try
            {
                checking = de.Users.First(u => u.Email.Equals(obj.Email));
            }
            catch (Exception) { }
            if (checking == null)
            {
                obj.RDate = DateTime.Now;
                de.Users.Add(obj);
                de.SaveChanges();
                ViewBag.Message = "User " + obj.FName + " " + obj.LName + " Registered Successfully..";
                ViewBag.Status = "alert_success";
            }
            else
            {
                ViewBag.Message = "Sorry!! This Email ID:  " + obj.Email + " Already Exists.";
                ViewBag.Status = "alert_error";
            }
            ViewBag.Show = "YES";
            return View("AddNewUser");
        }
        //Finish of AddUser Action Method...

        //Whenever admin want to view all the user are using this website...

        public ActionResult ViewUsers()
        {
            if (Session["EMAIL"] == null)
            {
                return Redirect("/Home/SignIn");

            }
            else
            {
                ViewBag.Show = "NO";

                List<User> UserList = de.Users.ToList();

                return View(UserList);
            }
        }
        //Finish of the ViewUsers page action method...

        //Whenever admin want to remove any users from his panel...
        public ActionResult RemoveUsers()
        {
            if (Session["EMAIL"] == null)
            {
                return Redirect("/Home/SignIn");

            }
            else
            {
                ViewBag.Show = "NO";
                ViewBag.Message = "EMPTY";
                List<User> UserList = de.Users.ToList();

                return View(UserList);
            }
        }
        //Finish of RemoveUsers Action method...

        //when the admin click on the complete button after the removal of users from the admin websit epanel...
        public ActionResult RemoveUserFromInDB(int id)
        {
            // Step-1 Removing the user from the User table and then all the data related to him...
            User temp = null;
            String name = "";
            try
            {
                temp = de.Users.First(u => u.UID == id);
                name = temp.FName + " " + temp.LName;
                de.Users.Remove(temp);
                List<Link> ls1 = new List<Link>();
                List<Message> ls2 = new List<Message>();
                List<ConvoLink> ls3 = new List<ConvoLink>();
                List<Commenta> ls4 = new List<Commenta>();
                List<ProfileData> ls5 = new List<ProfileData>();
                List<RandChatLink> ls6 = new List<RandChatLink>();
                List<Conversation> ls7 = new List<Conversation>();



                try
                {
                    ls1 = de.Links.Where(l => (l.LinkOf == id || l.LinkWith == id)).ToList();
                    if (ls1 != null)
                    {
                        foreach (var item in ls1)
                        {
                            de.Links.Remove(item);
                            de.SaveChanges();
                        }


                    }

                }
                catch (Exception e) { }
                try
                {
                    ls2 = de.Messages.Where(m => (m.SenderID == id || m.ReceiverID == id)).ToList();
                    if (ls2 != null)
                    {
                        foreach (var item in ls2)
                        {
                            de.Messages.Remove(item);
                            de.SaveChanges();
                        }
                    }


                }
                catch (Exception e) { }
                try
                {
                    ls3 = de.ConvoLinks.Where(cu => cu.UserID == id).ToList();
                    if (ls3 != null)
                    {
                        foreach (var item in ls3)
                        {
                            de.ConvoLinks.Remove(item);
                            de.SaveChanges();
                        }
                    }


                }
                catch (Exception e) { }
                try
                {
                    ls4 = de.Commentas.Where(cu => cu.UserID == id).ToList();
                    if (ls4 != null)
                    {
                        foreach (var item in ls4)
                        {
                            de.Commentas.Remove(item);
                            de.SaveChanges();
                        }
                    }


                }
                catch (Exception e) { }
                try
                {
                    ls5 = de.ProfileDatas.Where(cu => cu.UserID == id).ToList();
                    if (ls5 != null)
                    {
                        foreach (var item in ls5)
                        {
                            de.ProfileDatas.Remove(item);
                            de.SaveChanges();
                        }
                    }


                }
                catch (Exception e) { }
                try
                {
                    ls6 = de.RandChatLinks.Where(rcl => (rcl.LinkOf == id || rcl.LinkWith == id)).ToList();
                    if (ls6 != null)
                    {
                        foreach (var item in ls6)
                        {
                            de.RandChatLinks.Remove(item);
                            de.SaveChanges();
                        }
                    }
                }
                catch (Exception e) { }
                try
                {
                    ls7 = de.Conversations.Where(con => con.OwnerID == id).ToList();
                    if (ls7 != null)
                    {
                        foreach (var item in ls7)
                        {
                            de.Conversations.Remove(item);
                            de.SaveChanges();
                        }
                    }
                }
                catch (Exception e) { }
                //Now saving all the changesin the database...
                de.SaveChanges();
            }
            catch (Exception) { }
            ///Finish step-1

            //Now show the message to the admin panel that user has been removed succesfully by showing the following message
            ViewBag.Show = "NO";
            ViewBag.Message = "User " + name + " Has been Successfully Removed...";
            List<User> UserList = de.Users.ToList();

            return View("RemoveUsers", UserList);
        }
        //finish of the above action method RemoveUserFromInDB...

        public ActionResult DeadConvoesSettle()
        {
            // The ConvoLinks and CMessages of conversations that no longer exist (their owner was removed) go.
            List<int> live = de.Conversations.ToList().Select(c => c.ConversationID).ToList();
            List<ConvoLink> ls1 = de.ConvoLinks.ToList().Where(cl => !live.Contains(cl.ConvoID)).ToList();
            List<CMessage> ls2 = de.CMessages.ToList().Where(cm => !live.Contains(cm.ConvoID)).ToList();
            int settled = ls1.Select(cl => cl.ConvoID).Union(ls2.Select(cm => cm.ConvoID)).Count();
            de.ConvoLinks.RemoveRange(ls1);
            de.CMessages.RemoveRange(ls2);
            de.SaveChanges();
            ViewBag.Message = settled + " Dead Conversations Have been Successfully Settled...";
            return View();
        }
        //Finish of the DeadConvoesSettle Action Method...

        //When the admin try to log out his session will removed by this action method
        public ActionResult LoggoutAdmin()
        {
            Session.Remove("EMAIL");
            Session.Remove("ABOUT");
            Session.Remove("LOGO");
            Session.Remove("PASSWORD");
            Session.Remove("THEME");
            return Redirect("/Home/SignIn");
        }
        //Finish of the LoggoutAdmin action method.....
    }
}
