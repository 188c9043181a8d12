/*
 * Serves the signed-in side of a social and chat site: a feed of posts, profiles, links between
 * users, one-to-one chat, random-chat suggestions and group conversations, all stored through the
 * LinkChatDbEntities Entity Framework context. Each action builds its own context and identifies
 * the caller only through session values (UID, FName, LName, Email, Password, City, RDate) that
 * are written before these actions run. Most page actions first redirect to /Home/SignIn when
 * Session["Email"] is null. Single-row lookups use First inside an empty catch, so a missing row
 * leaves the variable null instead of failing the request. Uploaded images are written under
 * /Content/Images with a number-based file name, and the database keeps that path, or "NO" when
 * there is no image.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using FP.Models;
using System.Data.Entity;
using System.Data;

namespace FP.Controllers
{
    /// <summary>
    /// Every action reads the caller from the session rather than from a parameter, so the same URL
    /// shows different data to different signed-in users.
    /// </summary>
    public class UserController : Controller
    {
        /// <summary>
        /// Written only by LoadChatWithSpecificLink, which stores the id of the user being chatted
        /// with there.
        /// </summary>
        private int messageSingleActiveReceiver;
        /// <summary>
        /// Clears the pending notice so LoadSpecificConversation does not show a message left from
        /// an earlier member-add, then sends the user to the feed.
        /// </summary>
        public ActionResult StartOfSession()
        {
            Session["Notice"] = null;
            return Redirect("/User/Index");
        }
        /// <summary>
        /// Checks one direction only: the row whose LinkOf is the first argument and LinkWith the
        /// second. First throws when nothing matches, the catch keeps l null, and the result is
        /// false. AddLinkInDB writes both directions, so for links made there either order gives
        /// the same answer.
        /// </summary>
        public bool SearchLink(int LinkOf, int LinkWith)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            Link l = null;
            try
            {
                l = dbObj.Links.First(a => a.LinkOf == LinkOf && a.LinkWith == LinkWith);
            }catch(Exception e) { }
            if (l == null)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        /// <summary>
        /// Returns true when at least one ConvoLinks row pairs this conversation with this user. It
        /// is the gate that LoadSpecificConversation, SaveCMessageInDB and AddMemberToConvo check
        /// before they read or change a conversation.
        /// </summary>
        private bool IsConvoMember(int ConvoID, int UserID)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            return dbObj.ConvoLinks.Where(c => c.ConvoID == ConvoID && c.UserID == UserID).Count() != 0;
        }
        /// <summary>
        /// Builds the feed from every ProfileData row in memory: the caller's own posts at any
        /// privacy, plus posts from users the caller links to whose Privacy is exactly "Public" or
        /// "Friends". SearchLink opens a new context and runs a query for every post by another
        /// user.
        /// </summary>
        public ActionResult Index()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            List<ProfileData> allPostsinDB = new List<ProfileData>();
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            try
            {
                // Unboxing a missing UID throws a NullReferenceException; the catch below then
                // leaves the feed empty. An exception partway through the loop keeps only the
                // posts collected before it.
                int userID = (int)Session["UID"];
                foreach (ProfileData p in dbObj.ProfileDatas)
                {
                    // Own posts skip the privacy test. Another user's post needs both the
                    // caller-to-owner link and one of the two privacy values, so any other Privacy
                    // value hides it from linked users.
                    if (p.UserID == userID)
                    {
                        allPostsinDB.Add(p);
                    }
                    else if (SearchLink(userID, p.UserID) && (p.Privacy.Equals("Public") || p.Privacy.Equals("Friends")))
                    {
                        allPostsinDB.Add(p);
                    }
                }
            }
            catch (Exception e) { }
            // No OrderBy is used, so this only flips the order in which the store returned the
            // rows. Lists of zero or one item would look the same either way.
            if (allPostsinDB.Count() > 1) { allPostsinDB.Reverse(); }
            // Passes every comment in the table, not just those for the listed posts; the view has
            // to pair comments with posts.
            ViewBag.Comments = dbObj.Commentas.ToList();
            ViewBag.POSTS = allPostsinDB;

            return View();
        }
        /// <summary>
        /// The bound Commenta comes from the request, but its time, display name and user id are
        /// overwritten from the server clock and session, so posted values for those fields are
        /// discarded. With FName "Sara" and LName "Ali" the name becomes "Sara Ali".
        /// </summary>
        public ActionResult AddNewComment(Commenta obj)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            obj.CTime = DateTime.Now;
            obj.UserName = (String)Session["FName"];
            obj.UserName += " " + (String)Session["LName"];
            obj.UserID = (int)Session["UID"];
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            dbObj.Commentas.Add(obj);
            dbObj.SaveChanges();
            return Redirect("/User/Index");
        }
        /// <summary>
        /// The model comes from session values, not from the database, so the form shows what was
        /// stored in the session.
        /// </summary>
        public ActionResult EditProfile()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            User LoggedInUser = getActiveUser();
            return View(LoggedInUser);
        }
        /// <summary>
        /// Copies the session keys into a new, untracked User. The UID and RDate casts unbox, so
        /// they throw a NullReferenceException when those keys are missing; the string keys just
        /// come back null. Every caller therefore needs a populated session.
        /// </summary>
        public User getActiveUser()
        {
            User LoggedInUser = new User();
            LoggedInUser.UID = (int)Session["UID"];
            LoggedInUser.FName = (String)Session["FName"];
            LoggedInUser.LName = (String)Session["LName"];
            LoggedInUser.Email = (String)Session["Email"];
            LoggedInUser.Password = (String)Session["Password"];
            LoggedInUser.City = (String)Session["City"];
            LoggedInUser.RDate = (DateTime)Session["RDate"];
            return LoggedInUser;
        }
        /// <summary>
        /// Lists the users the caller links to by following each LinkOf row to its LinkWith user.
        /// If a LinkWith id has no User row, First throws and the list stops at that point.
        /// ViewLinks, RemoveALink and LoadChatWithSpecificLink repeat this lookup.
        /// </summary>
        public ActionResult Chat()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<User> ALinkedUsers = new List<User>();
            User LoggedInUser = getActiveUser();
            try
            {
                var dbResults = dbObj.Links.Where(l => l.LinkOf == LoggedInUser.UID);
                foreach (var l in dbResults)
                { 
                    User u = dbObj.Users.First(k => k.UID == l.LinkWith);
                    ALinkedUsers.Add(u);
                }
            }
            catch (Exception e) { }
            return View(ALinkedUsers);
        }
        /// <summary>
        /// Suggests up to 20 random-chat partners and records each pairing. Candidates are users
        /// with no link row pointing from them to the caller. When there are 20 or more candidates
        /// their order is reversed before picking. A user is picked only if they have fewer than 20
        /// RandChatLinks rows as LinkOf. For example, with 25 candidates the list is reversed and
        /// the first 20 that pass the checks are taken.
        /// </summary>
        public ActionResult RandomChat() {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<User> SUsers = new List<User>();
            List<User> AUsers = new List<User>();
            User LoggedInUser = getActiveUser();
            foreach(User u in dbObj.Users)
            {
                // Uses the candidate-to-caller direction. The caller usually passes this test, so
                // the self check below is what keeps the caller out of the picks.
                if (SearchLink(u.UID, LoggedInUser.UID)== false)
                {
                    AUsers.Add(u);
                }

            }
            if (AUsers.Count() >= 20)
            {
                AUsers.Reverse();
            }
            foreach (User u in AUsers)
            {
                if (u.UID != LoggedInUser.UID && SUsers.Count() < 20)
                {
                    // This count is a fresh database query on every pass, so rows inserted by
                    // AddInDbRandChatLinks earlier in the loop count against the 20-row limit.
                    if (dbObj.RandChatLinks.Where(r => r.LinkOf == u.UID).Count() < 20)
                    {
                        SUsers.Add(u);
                        // Any earlier pairing of the same two users in either direction makes this
                        // call insert nothing, but the user still appears in the list.
                        AddInDbRandChatLinks(u.UID, LoggedInUser.UID);
                    }
                }
            }
            return View(SUsers);
           

        }
        /// <summary>
        /// Matches a random-chat row in either direction. First throws when no row matches, and the
        /// method returns false for that and for any other exception.
        /// </summary>
        public bool InRandDB(int u1, int u2) {

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            RandChatLink l = null;
            try
            {
                l = dbObj.RandChatLinks.First(a => (a.LinkOf == u1 && a.LinkWith == u2) || (a.LinkOf == u2 && a.LinkWith == u1));
                if (l != null)
                {
                    return true;
                }
            }
            catch (Exception e) { }
            return false;
        }
        /// <summary>
        /// Inserts two mirrored rows with the same timestamp and saves them in one SaveChanges, so
        /// the pair is stored together or not at all. Returns true only after an insert; an
        /// existing pair or any exception gives false.
        /// </summary>
        public bool AddInDbRandChatLinks(int U1, int U2)
        {
            try
            {
                if (!InRandDB(U1, U2))
                {
                    LinkChatDbEntities dbObj = new LinkChatDbEntities();
                    RandChatLink r = new RandChatLink();
                    r.LinkOf = U1;
                    r.LinkWith = U2;
                    r.DateTime = DateTime.Now;
                    dbObj.RandChatLinks.Add(r);
                    RandChatLink r2 = new RandChatLink();
                    r2.LinkOf = U2;
                    r2.LinkWith = U1;
                    r2.DateTime = r.DateTime;
                    dbObj.RandChatLinks.Add(r2);
                    dbObj.SaveChanges();
                    return true;
                }
            }
            catch (Exception e) { };
           return false;
        }
        /// <summary>
        /// Stores a one-to-one text message from the session user. int.Parse throws a
        /// FormatException, which is not caught, when ReceiverID is not a number. MsgImage "NO"
        /// marks the message as text only, and Seen is left unset for LoadChatWithSpecificLink to
        /// update.
        /// </summary>
        public ActionResult SaveMessageInDB(string ReceiverID, string Statement)
        {
            int RID = int.Parse(ReceiverID);
            Message m = new Message();
            User LoggedInUser = getActiveUser();
            m.SenderID = LoggedInUser.UID;
            m.ReceiverID = RID;
            m.MessageTime = DateTime.Now;
            m.Statement = Statement;
            m.MsgImage = "NO";
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            dbObj.Messages.Add(m);
            dbObj.SaveChanges();
            return Redirect("/User/LoadChatWithSpecificLink/" + RID);

            
        }
        /// <summary>
        /// Lists the conversations the caller belongs to by following the caller's ConvoLinks rows.
        /// If the Conversations table is empty, the lookups are skipped. A link to a missing
        /// conversation makes First throw and ends the list there.
        /// </summary>
        public ActionResult Conversation() {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<Conversation> LinkedConvos = new List<Conversation>();
            if (dbObj.Conversations.Count() != 0)
            {
                try
                {
                    int userID = (int)Session["UID"];
                    List<ConvoLink> AllConvoLinks = dbObj.ConvoLinks.Where(c => c.UserID == userID).ToList();
                    foreach (ConvoLink l in AllConvoLinks)
                    {
                        Conversation C = dbObj.Conversations.First(k => k.ConversationID == l.ConvoID);
                        LinkedConvos.Add(C);
                    }
                }catch(Exception ex) { }
            }


            return View(LinkedConvos);
        }
        /// <summary>
        /// Saves a post with an optional image. Request.Files[0] must exist, so the form has to
        /// post a file field even when it is left empty. The post's owner is the session UID, not
        /// the UserID field.
        /// </summary>
        [HttpPost]
        public ActionResult AddPostFromFoam(string Subject,string Status, string UserID,string Privacy)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }
            string Databaseurl = "NO";
            if (Request.Files[0].ContentLength != 0 && !Request.Files[0].ToString().Equals(""))
            {
                LinkChatDbEntities dbObj = new LinkChatDbEntities();
                int pid;
                if (dbObj.ProfileDatas.Count() == 0)
                {
                    pid = 1;
                }
                else
                {
                    // Guesses the new post's id as the last PID returned plus one, for example 41
                    // becomes file 42.jpg. The context is never saved, so only the local pid value
                    // is used.
                    pid = (++dbObj.ProfileDatas.ToList().Last().PID);
                }
                Databaseurl = "/Content/Images/POSTS/" + pid.ToString() + ".jpg";
                // Every uploaded file is written to the same path, so with several files the last
                // one written is the one kept.
                for (int i = 0; i < Request.Files.Count; i++)
                {
                    var file = Request.Files[i];
                    file.SaveAs(Server.MapPath(Databaseurl));
                }
                
            }
            // An empty status is stored as "NO", the same marker the code uses for a missing
            // image; a null Status would throw here.
            if (Status.Equals(""))
            {
                Status = "NO";
            }
            if (AddPostInDB(Session["UID"].ToString(), Subject, Databaseurl, Status, Privacy))
            {
                return Redirect("/User/profile");
            }
            else
            {
                return Redirect("/User/EditProfile");
            }
        }
        /// <summary>
        /// Returns false when the save throws, and the caller then sends the user back to
        /// EditProfile. int.Parse sits outside the try, so a non-numeric UserID throws instead of
        /// returning false.
        /// </summary>
        public bool AddPostInDB(string UserID, string Subject, string postImage,string Status,string Privacy)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            ProfileData p = new ProfileData();
            p.PostTime = DateTime.Now;
            p.Image = postImage;
            p.Subject = Subject;
            p.Privacy = Privacy;
            p.UserID = int.Parse(UserID);
            p.Status = Status;
            bool isDone = true;
            try
            {
                dbObj.ProfileDatas.Add(p);
                dbObj.SaveChanges();
            }catch(Exception ex) { isDone = false; }
            return isDone;
        }
        /// <summary>
        /// Shows the caller's own posts at every privacy level, with the order returned by the
        /// store reversed, as in Index. The model is the session-built user.
        /// </summary>
        public ActionResult profile()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            User LoggedInUser = getActiveUser();
            List<ProfileData> UserPosts = new List<ProfileData>();
            try
            {
                var dbResults = dbObj.ProfileDatas.Where(l => l.UserID == LoggedInUser.UID);
                foreach (ProfileData s in dbResults)
                {
                    UserPosts.Add(s);
                }
            }
            catch (Exception ex) { }
            UserPosts.Reverse();
            ViewBag.POSTS = UserPosts;
            return View(LoggedInUser);
        }
        /// <summary>
        /// Uses the same linked-user lookup as Chat, and SearchUsers renders its filtered results
        /// with this view.
        /// </summary>
        public ActionResult ViewLinks()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<User> ALinkedUsers = new List<User>();
            User LoggedInUser = getActiveUser();
            try
            {
                var dbResults = dbObj.Links.Where(l => l.LinkOf == LoggedInUser.UID);
                foreach (var l in dbResults)
                {
                    User u = dbObj.Users.First(k => k.UID == l.LinkWith);
                    ALinkedUsers.Add(u);
                }
            }
            catch (Exception e) { }
            return View(ALinkedUsers);
        }
        /// <summary>
        /// Lists users the caller has no link to, leaving out the caller. When the Links table is
        /// empty, every other user is returned straight away. Otherwise each user costs one First
        /// query in the caller-to-user direction.
        /// </summary>
        public ActionResult AddNewLink()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            User LoggedInUser = getActiveUser();
            if (dbObj.Links.Count() == 0){
                return View(dbObj.Users.ToList().Where(a => a.UID != LoggedInUser.UID));
            }
            List<User> AllUsersNotLinked = new List<User>();
            
            try
            {
                foreach (User i in dbObj.Users)
                {
                    if (i.UID != LoggedInUser.UID)
                    { Link l = null;
                        try
                        {
                            l = dbObj.Links.
                              First(k => k.LinkOf == LoggedInUser.UID && k.LinkWith== i.UID);
                        }
                        catch (Exception e) { }
                        if (l == null)//agr nai bani koi added link
                        {
                            AllUsersNotLinked.Add(i);
                        }
                    }
                }
            }
            catch (Exception e) { }
                return View(AllUsersNotLinked); 

        }
        /// <summary>
        /// Filters the caller's linked users by substring on "FName LName", City or Email.
        /// string.Contains is ordinal and case-sensitive, so "Ali" matches "Ali Khan" but "ali"
        /// does not. A null SearchString or a null City makes Contains throw, and the catch then
        /// returns whatever matched so far.
        /// </summary>
        public ActionResult SearchUsers(String SearchString)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            User LoggedInUser = getActiveUser();
            List<User> ALinkedUsers = new List<User>();
            List<User> FinalRes = new List<User>();
            try
            {
                var dbResults = dbObj.Links.Where(l => l.LinkOf == LoggedInUser.UID);
                foreach (var l in dbResults)
                {
                    User u = dbObj.Users.First(k => k.UID == l.LinkWith);
                    ALinkedUsers.Add(u);
                }

                foreach (User u in ALinkedUsers)
                {
                    string UserFullName = u.FName + " " + u.LName;
                    if (UserFullName.Contains(SearchString) || u.City.Contains(SearchString)
                        || u.Email.Contains(SearchString))
                    {
                        FinalRes.Add(u);
                    }
                }
            }
            catch (Exception e) { }
            return View("ViewLinks",FinalRes);
        }
        /// <summary>
        /// Applies the same search rules as SearchUsers to the users not yet linked and renders the
        /// AddNewLink view, so results appear on the add-link page.
        /// </summary>
        public ActionResult SearchUsersAddNew(String SearchString)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<User> AllUsers = new List<User>();
            User LoggedInUser = getActiveUser();
            List<User> FRes = new List<User>();
            try
            {
                foreach (User i in dbObj.Users)
                {
                    if (i.UID != LoggedInUser.UID)
                    {
                        Link l = null;
                        try
                        {
                            l = dbObj.Links.
                                          First(k => k.LinkOf == LoggedInUser.UID && k.LinkWith == i.UID);
                        }
                        catch (Exception e) { }
                        if (l == null)//agr nai bani koi added link
                        {
                            AllUsers.Add(i);
                        }
                    }
                }
                foreach (User u in AllUsers)
                {
                    string UserFullName = u.FName + " " + u.LName;
                    if (UserFullName.Contains(SearchString) || u.City.Contains(SearchString)
                        || u.Email.Contains(SearchString))
                    {
                        FRes.Add(u);
                    }
                }
            }
            catch (Exception e) { }
            return View("AddNewLink",FRes);
        }
        /// <summary>
        /// Only shows the form that posts to AddConversation.
        /// </summary>
        public ActionResult CreateNewConversation()
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            return View();
        }
        /// <summary>
        /// Creates a group conversation owned by the caller and makes the owner its first member.
        /// Like AddPostFromFoam, it needs a file field in the request.
        /// </summary>
        public ActionResult AddConversation(String ConvoName)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            Conversation obj = new Conversation();
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            obj.OwnerID = (int)Session["UID"];
            obj.ConvoName = ConvoName;
            obj.ConvoImage =  "NO";
            if(Request.Files[0].ContentLength != 0 && !Request.Files[0].ToString().Equals(""))
            {
                int cid;
                    if (dbObj.Conversations.Count() == 0)
                    {
                        cid = 1;
                    }
                    else
                    {
                        // The image name uses the last returned ConversationID plus one, for
                        // example 7 becomes 8.jpg; the key actually stored is set by the database.
                        cid = dbObj.Conversations.ToList().Last().ConversationID + 1;
                    }
                obj.ConvoImage = "/Content/Images/Convo/" + cid.ToString() + ".jpg";
                for (int i = 0; i < Request.Files.Count; i++)
                {
                    var file = Request.Files[i];
                    file.SaveAs(Server.MapPath(obj.ConvoImage));
                }
            }
               
               
           
            // Two saves are needed because the membership row reads obj.ConversationID, which is
            // only filled in after the first SaveChanges writes the conversation.
            dbObj.Conversations.Add(obj);
            dbObj.SaveChanges();
            dbObj.ConvoLinks.Add(new ConvoLink { ConvoID = obj.ConversationID, UserID = obj.OwnerID });
            dbObj.SaveChanges();
            return Redirect("/User/Conversation");
        }
        /// <summary>
        /// Loads every message between the caller and user id in both directions, marks the latest
        /// one seen when the other user sent it, and passes the caller's linked users as the model
        /// for the contact list.
        /// </summary>
        public ActionResult LoadChatWithSpecificLink(int id)
        {
            //url/User/LoadChatWithSpecificLink/id(receiver)
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            User LoggedInUser = getActiveUser();
            messageSingleActiveReceiver = id;
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<Message> allChatMessages = new List<Message>();
            try
            {
                // No OrderBy is applied, so "last" below means the last row the store returned.
                allChatMessages = dbObj.Messages.Where(m => (m.SenderID == LoggedInUser.UID && m.ReceiverID == id) ||
                (m.SenderID == id && m.ReceiverID == LoggedInUser.UID)).ToList();
                if (allChatMessages.Count() > 0)
                {
                    // Only that one message gets Seen = "YES". Earlier unread messages keep their
                    // value, and the caller's own last message is left alone.
                    if (allChatMessages.Last().SenderID != (int)Session["UID"])
                    {
                        Message ms = allChatMessages.Last();
                        ms.Seen = "YES";
                        dbObj.Entry(ms).State = EntityState.Modified;
                        dbObj.SaveChanges();
                    }
                }
            }
            catch (Exception e) { }
            //------------------------ jis sy chat krni h sirf wo bhejny h and loggedin user bhi
            User ChatWith = dbObj.Users.First(u => u.UID == id);
            // ChatWith is looked up with First outside any try, so an id with no User row makes
            // this action throw.
            ViewBag.ChatWithNAME = ChatWith.FName + " " + ChatWith.LName;
            ViewBag.ChatterIDR = ChatWith.UID;
            ViewBag.MessagesList = allChatMessages;
            //--------- Friends agha han jo nhi bajny
            List<User> ALinkedUsers = new List<User>();
            try
            {
                var dbResults = dbObj.Links.Where(l => l.LinkOf == LoggedInUser.UID);
                foreach (var l in dbResults)
                {
                    User u = dbObj.Users.First(k => k.UID == l.LinkWith);
                    ALinkedUsers.Add(u);
                }
            }
            catch (Exception e) { }
            return View(ALinkedUsers);

        }
        /// <summary>
        /// Shows one group conversation with its messages and the caller's conversation list. A
        /// notice shows once: AddMemberToConvo sets Notifiable to "YES" together with Notice, and
        /// this action sets it to "NO" after copying the notice into ViewBag.
        /// </summary>
        public ActionResult LoadSpecificConversation(int id)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }
            if (Session["Notice"] != null){
                if (((String)Session["Notifiable"]).Equals("YES"))
                {
                    ViewBag.Notify = (String)Session["Notice"];
                    Session["Notifiable"] = "NO";
                }
            }
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<CMessage> AllMessages = new List<CMessage>();
            ViewBag.ConvoID = id;//jisko chat bhejni h
            String name = "";
            try
            {
                // An unknown id leaves the name as an empty string instead of failing the page.
                name = (dbObj.Conversations.First(u => u.ConversationID == id)).ConvoName;
            }
            catch (Exception ex) { }
            ViewBag.ConvoName = name;
            //saare messages
            try
            {
               // Non-members still get the page and the name, but with an empty message list.
               if (IsConvoMember(id, (int)Session["UID"]))
               {
                   AllMessages = (dbObj.CMessages.Where(m => m.ConvoID == id)).ToList();
               }
            }catch(Exception e) { }
            ViewBag.MessagesList = AllMessages;
            List<Conversation> LinkedConvos = new List<Conversation>();
            try
            {
                int userID = (int)Session["UID"];
                List<ConvoLink> AllConvoLinks = dbObj.ConvoLinks.Where(c => c.UserID == userID).ToList();
                foreach (ConvoLink l in AllConvoLinks)
                {
                    Conversation C = dbObj.Conversations.First(k => k.ConversationID == l.ConvoID);
                    LinkedConvos.Add(C);
                }
            }
            catch (Exception ex) { }
            return View(LinkedConvos);
        }
        /// <summary>
        /// Saves a group message, with an optional image, after checking that the caller is a
        /// member. Request.Files[0] must exist, as in AddPostFromFoam. On success it redirects to
        /// the conversation; if the save fails it redirects to the one-to-one chat list.
        /// </summary>
        [HttpPost]
        public ActionResult SaveCMessageInDB(string SenderID,string ConvoID, string Statement)
        {
            if (!IsConvoMember(int.Parse(ConvoID), (int)Session["UID"])) { return Redirect("/User/Conversation"); }
            string Databaseurl = "NO";
            if (Request.Files[0].ContentLength != 0 && !Request.Files[0].ToString().Equals(""))
            {
                LinkChatDbEntities dbObj = new LinkChatDbEntities();
                int cmid = 1;
                if (dbObj.CMessages.Count() != 0)
                {
                    // The image number is the last returned CMID plus one, for example 9 becomes
                    // 10.jpg. The change to the tracked entity is never saved, because this
                    // context is dropped.
                    cmid = dbObj.CMessages.ToList().Last().CMID += 1;

                }

                Databaseurl = "/Content/Images/CMsgPic/" + cmid +".jpg";
                for (int i = 0; i < Request.Files.Count; i++)
                {
                    var file = Request.Files[i];
                    file.SaveAs(Server.MapPath(Databaseurl));
                }

            }
            // An empty statement is stored as "NO", which marks an image-only message.
            if (Statement.Equals(""))
            {
                Statement = "NO";
            }
            if (AddCMessageInDB(ConvoID, Statement, Databaseurl, SenderID))
            {
                return Redirect("/User/LoadSpecificConversation/" + ConvoID);
            }
            else
            {
                return Redirect("/User/Chat");
            }
        }
        /// <summary>
        /// The sender id and the first-name-only SenderName come from the session, so the SenderID
        /// argument does not decide who the sender is. A save failure returns false, but a
        /// non-numeric ConvoID throws before the try.
        /// </summary>
        public bool AddCMessageInDB(String ConvoID, String Statement, string ImageUrl,String SenderID)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            CMessage obj = new CMessage();
            obj.MessageTime = DateTime.Now;
            obj.ConvoID = int.Parse(ConvoID);
            obj.SenderName = (String)Session["FName"];
            obj.Statement = Statement;
            obj.MsgImage = ImageUrl;
            obj.SenderID = (int)Session["UID"];
            bool isDone = true;
            try
            {
                dbObj.CMessages.Add(obj);
                dbObj.SaveChanges();
            }catch(Exception ex) { isDone = false; }
            return isDone;
        }
        /// <summary>
        /// Adds a user, found by exact email, to a conversation the caller already belongs to. The
        /// email comes from Request["frndEmail"]. After the membership gate, every outcome sets one
        /// Session["Notice"] and redirects to the conversation, where it is shown once.
        /// </summary>
        public ActionResult AddMemberToConvo(int id)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            if (!IsConvoMember(id, (int)Session["UID"])) { return Redirect("/User/Conversation"); }
            User u = null;
            string fndsEmail = Request["frndEmail"];
            // Set before any outcome is known, so whichever notice is written next is marked to be
            // shown.
            Session["Notifiable"] = "YES";
            try
            {
              
                 u = dbObj.Users.First(l => l.Email == fndsEmail);
            }
            catch (Exception e) { }
            // A missing email, or more than one failure inside the lookup, all end up here as
            // "doesn't exist".
            if (u != null)//user with that email exists
            {
                ConvoLink l = null;
                try
                {
                    l = dbObj.ConvoLinks.First(c => c.ConvoID == id
                    && c.UserID == u.UID);
                }
                catch (Exception e) { }
                // Checking for an existing row first means adding the same person twice reports a
                // notice instead of inserting a second membership row.
                if (l == null)//nai bani pehly se add krny ki
                {
                    
                    try
                    {
                        ConvoLink C = new ConvoLink();
                        C.ConvoID = id;
                        C.UserID = u.UID;
                        dbObj.ConvoLinks.Add(C);
                        dbObj.SaveChanges();
                        Session["Notice"] = u.FName + " " + u.LName + " has Been Added Successfully...";
                        return Redirect("/User/LoadSpecificConversation/" + id);
                    }
                    catch(Exception e)
                    {
                        Session["Notice"] = "Unable To Add This User...";
                        return Redirect("/User/LoadSpecificConversation/" + id);
                    }
                }
                else
                {
                    Session["Notice"] = "User Already Exists in This Convo...";
                    return Redirect("/User/LoadSpecificConversation/" + id);
                }
                
            }
            else
            {
                Session["Notice"] = "Entered User  ID doesnt Exist..";
                return Redirect("/User/LoadSpecificConversation/" + id);
            }

           
        }
        /// <summary>
        /// Shows another user's profile with privacy rules: your own profile shows every post; a
        /// profile whose owner links to you shows "Public" and "Friends" posts; any other shows
        /// only "Public" posts. An unknown id renders NotFoundError.
        /// </summary>
        public ActionResult VisitSomeOnesProfile(int id)
        {
            if (Session["Email"] == null) { return Redirect("/Home/SignIn"); }

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            User u = null;
            try
            {

                u = dbObj.Users.First(a => a.UID == id);
            }
            catch (Exception e) { }
            if (u == null)
            {
                return View("NotFoundError");
            }
            User LoggedInUser = getActiveUser();
            List<ProfileData> GetAllPosts = new List<ProfileData>();
            if (id == LoggedInUser.UID)
            {
                try
                {
                    GetAllPosts = (dbObj.ProfileDatas.Where(p => p.UserID == id)).ToList();
                }
                catch (Exception e)
                {
                    
                }
            }
            else
            {
               Link l = null;
                try
                {
                    // The link checked is from the profile owner to the viewer, the opposite
                    // direction to the one Index uses.
                    l = dbObj.Links.First(k => k.LinkOf == id && k.LinkWith == LoggedInUser.UID);
                }
                catch (Exception e) { }
                if (l != null)
                {
                    try
                    {
                        GetAllPosts = (dbObj.ProfileDatas.Where(p => p.UserID == id && (p.Privacy.Equals("Public") 
                        || p.Privacy.Equals("Friends")))).ToList();
                    }
                    catch (Exception e) { }


                }
                else
                {

                    try
                    {
                        GetAllPosts = (dbObj.ProfileDatas.Where(p => p.UserID == id && (p.Privacy.Equals("Public"))))
                            .ToList();
                    }
                    catch (Exception e) { }
                }


            }
            // Posts come back in the store's order and are reversed for display, like the other
            // post lists, then shown with the shared profile view and the visited user as model.
            GetAllPosts.Reverse();
            ViewBag.POSTS = GetAllPosts;
            return View("profile", u);
        }
        public ActionResult NotFoundError()
        {
            return View();
        }
        /// <summary>
        /// Creates a two-way link: one row from the caller to id and one from id back to the
        /// caller, each saved on its own. An unknown id, or an existing caller-to-id link, just
        /// returns to the add-link page.
        /// </summary>
        public ActionResult AddLinkInDB(int id)
        {
            
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            User u = null;
            try
            {
                u = dbObj.Users.First(a => a.UID == id);
            }catch(Exception e) { }
            User LoggedInUser = getActiveUser();
            if (u == null || SearchLink(LoggedInUser.UID, id)) { return Redirect("/User/AddNewLink"); }
            //agr dono taraf sy link chahiye to 2 links add krdo bas  --if one sided koi masla nhi h
            Link l1 = new Link();
            l1.LinkOf = LoggedInUser.UID;
            l1.LinkWith = id;
            dbObj.Links.Add(l1);
            dbObj.SaveChanges();
            Link l2 = new Link();
            l2.LinkOf = id;
            l2.LinkWith = LoggedInUser.UID;
            dbObj.Links.Add(l2);
            dbObj.SaveChanges();


            return Redirect("/User/AddNewLink");
        }
        //-------- deleting post
        public ActionResult DeletePostInDB(int id)
        {
            // The query matches both the post id and the session user, so a post owned by someone
            // else is not found and nothing is deleted.
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            ProfileData pd = null;
            try
            {
                int ownerID = (int)Session["UID"];
                pd = dbObj.ProfileDatas.First(p => p.PID == id && p.UserID == ownerID);
            }catch(Exception e) { }
            if (pd != null)
            {
                dbObj.ProfileDatas.Remove(pd);
                dbObj.SaveChanges();
            }
            return Redirect("/User/profile");
        }
        /// <summary>
        /// Lists the caller's linked users so one can be picked for DeleteLinkFromDB.
        /// </summary>
        public ActionResult RemoveALink()
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<User> ALinkedUsers = new List<User>();
            User LoggedInUser = getActiveUser();
            try
            {
                var dbResults = dbObj.Links.Where(l => l.LinkOf == LoggedInUser.UID);
                foreach (var l in dbResults)
                {
                    User u = dbObj.Users.First(k => k.UID == l.LinkWith);
                    ALinkedUsers.Add(u);
                }
            }
            catch (Exception e) { }
            return View(ALinkedUsers);

        }
        /// <summary>
        /// Saves the profile picture to a path keyed by UID, so each upload overwrites the previous
        /// file. Dp is set to that path even when no file was sent, because the loop then just runs
        /// zero times.
        /// </summary>
        [HttpPost]
        public ActionResult SaveInDP()
        {
            User LoggedInUser = getActiveUser();
            string Databaseurl = "/Content/Images/DPs/" + LoggedInUser.UID.ToString() + ".jpg";

            for (int i = 0; i < Request.Files.Count; i++)
            {
                var file = Request.Files[i];
                file.SaveAs(Server.MapPath(Databaseurl));
            }
            try
            {
                LinkChatDbEntities dbObj = new LinkChatDbEntities();

                User u = dbObj.Users.First(i => i.UID == LoggedInUser.UID);
                u.Dp = Databaseurl;
                dbObj.Entry(u).State = EntityState.Modified;
                dbObj.SaveChanges();
            }catch(Exception e) { }
            return Redirect("/User/profile");

            
        }
        /// <summary>
        /// Works like SaveInDP, but writes to the Cover folder and updates the Cover field.
        /// </summary>
        [HttpPost]
        public ActionResult SaveInDPCover()
        {
            User LoggedInUser = getActiveUser();
            string Databaseurl = "/Content/Images/Cover/" + LoggedInUser.UID.ToString() + ".jpg";

            for (int i = 0; i < Request.Files.Count; i++)
            {
                var file = Request.Files[i];
                file.SaveAs(Server.MapPath(Databaseurl));
            }
            try
            {
                LinkChatDbEntities dbObj = new LinkChatDbEntities();

                User u = dbObj.Users.First(i => i.UID == LoggedInUser.UID);
                u.Cover = Databaseurl;
                dbObj.Entry(u).State = EntityState.Modified;
                dbObj.SaveChanges();
            }
            catch (Exception e) { }
            return Redirect("/User/profile");


        }

       
        /// <summary>
        /// Saves an image message. The file number is the last returned MID plus one, for example
        /// 57 becomes 58.jpg; the tracked entity's change is never saved. Then AddMessage stores
        /// the path, and the caller is redirected to the chat even if that store failed.
        /// </summary>
        [HttpPost]
        public ActionResult SaveMessagePicInDP(string ReceiverID)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            int id = dbObj.Messages.Count() == 0 ? 1 : (++dbObj.Messages.ToList().Last().MID);
            string Databaseurl = "/Content/Images/MessagePic/" + id.ToString() + ".jpg";
            for (int i = 0; i < Request.Files.Count; i++)
            {
                var file = Request.Files[i];
                file.SaveAs(Server.MapPath(Databaseurl));
            }
            int RID = int.Parse(ReceiverID);
            AddMessage(RID,Databaseurl);
           return Redirect("/User/LoadChatWithSpecificLink/" + RID);
            

        }
        /// <summary>
        /// Stores a message with Statement "NO", which marks it as image only. Save errors are
        /// swallowed, so the caller cannot tell whether it was written.
        /// </summary>
        public void AddMessage(int RID, String msgImage)
        {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            User LoggedInUser = getActiveUser();
            Message m = new Message();
            m.MessageTime = DateTime.Now;
            m.SenderID = LoggedInUser.UID;
            m.Statement = "NO";
            m.ReceiverID = RID;
            m.MsgImage = msgImage;
            try
            {
                dbObj.Messages.Add(m);
                dbObj.SaveChanges();
            }catch(Exception e) { }




        }
        /// <summary>
        /// Removes the link rows in both directions between the caller and id, and saves once. When
        /// no rows match, SaveChanges has nothing to write.
        /// </summary>
        public ActionResult DeleteLinkFromDB(int id)
        {
            User LoggedInUser = getActiveUser();

            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<Link> links = null;
            try
            {
               links = (dbObj.Links.Where(a => (a.LinkOf == LoggedInUser.UID && a.LinkWith == id) || 
               (a.LinkOf == id && a.LinkWith == LoggedInUser.UID))).ToList();
            }
            catch (Exception e) { }
            foreach (Link l in links)
            {
                dbObj.Links.Remove(l);
            }
            dbObj.SaveChanges();
            return Redirect("/User/RemoveALink");
        }
        /// <summary>
        /// Removes the seven keys that getActiveUser reads. Once Email is gone, every guarded
        /// action redirects to sign-in. Notice and Notifiable stay in the session.
        /// </summary>
        public ActionResult LoggoutUser()
        {
            Session.Remove("UID");
            Session.Remove("FName");
            Session.Remove("LName");
            Session.Remove("Email");
            Session.Remove("Password");
            Session.Remove("City");
            Session.Remove("RDate");
            return Redirect("/Home/SignIn");
        }

        /// <summary>
        /// Builds the same conversation list as Conversation, for the page that offers leaving.
        /// </summary>
        public ActionResult LeaveAConversation() {
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            List<Conversation> LinkedConvos = new List<Conversation>();
            if (dbObj.Conversations.Count() != 0)
            {
               
                try
                {
                    int userID = (int)Session["UID"];
                    List<ConvoLink> AllConvoLinks = dbObj.ConvoLinks.Where(c => c.UserID == userID).ToList();
                    foreach (ConvoLink l in AllConvoLinks)
                    {
                        Conversation C = dbObj.Conversations.First(k => k.ConversationID == l.ConvoID);
                        LinkedConvos.Add(C);
                    }
                }
                catch (Exception ex) { }
            }


            return View(LinkedConvos);
        }
        /// <summary>
        /// Removes only the caller's membership row for conversation id. The conversation, its
        /// messages and the other members stay, even when the caller is the owner.
        /// </summary>
        public ActionResult DeleteConversationLinkFromDB(int id)
        {
            ConvoLink l = null;
            LinkChatDbEntities dbObj = new LinkChatDbEntities();
            try
            {
               int user = (int)Session["UID"];
               l = dbObj.ConvoLinks.First(c => c.UserID == user && c.ConvoID == id);
            }catch(Exception e) { }
            if (l != null) {
                dbObj.ConvoLinks.Remove(l);dbObj.SaveChanges();
               
            }
            return Redirect("/User/LeaveAConversation");


        }
    }
}
