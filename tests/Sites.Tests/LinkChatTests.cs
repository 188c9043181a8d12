/*
 * Exercises the LinkChat site on port 8081 through Browser sessions, checking each result both in
 * the returned pages and with direct queries on the linkchat database through Db. NewUser
 * registers and signs in a fresh account and returns its UID. SignIn first loads the sign-in page
 * so the token read from it can be posted with the credentials. Admin reads the admin's e-mail and
 * password from the AdminWebs table. Uploaded files are checked by reading them back under
 * src/LinkChat, since the site stores paths such as /Content/Images/... relative to that folder.
 * The one test that changes site-wide text and images restores them in a finally block.
 */
using Xunit;

namespace Sites.Tests;

// The LinkChat site (namespace FP) on port 8081.
public class LinkChatTests
{
    /// <summary>
    /// Used as uploaded image content; tests compare files on disk against these bytes one by one.
    /// </summary>
    private static readonly byte[] Picture = { 0xFF, 0xD8, 0xFF, 0xD9 };
    /// <summary>
    /// Stored image paths begin with a slash, so Saved appends them to this folder by string
    /// concatenation rather than Path.Combine.
    /// </summary>
    private static readonly string Site = Path.Combine(Browser.Root, "src/LinkChat");
    private static readonly string Images = Path.Combine(Site, "Content/Images");

    // The file that a path the site stored (/Content/Images/...) names.
    private static byte[] Saved(string path) => File.ReadAllBytes(Site + path);

    /// <summary>
    /// Runs a query on the linkchat database and returns its single value; tests treat a null
    /// result as no matching row, and count(*) comes back as a long.
    /// </summary>
    private static object Db(string sql, params object[] values) => Browser.Scalar("linkchat", sql, values);

    /// <summary>
    /// Loads /Home/SignIn first because DoSignin is posted with the __RequestVerificationToken
    /// taken from that page. Callers check the outcome: /User/Index for users, /Admin/Index for the
    /// admin, and a page still holding the DoSignin form for a wrong password.
    /// </summary>
    private static Browser SignIn(string email, string password)
    {
        var browser = new Browser(8081);
        browser.Get("/Home/SignIn");
        browser.Post("/Home/DoSignin", ("__RequestVerificationToken", browser.Token), ("Email", email), ("Password", password));
        return browser;
    }

    /// <summary>
    /// The first name is "F" plus the unique e-mail, so displayed names are unique too; tests that
    /// group users by city pass their own unique city instead of the default.
    /// </summary>
    private static Browser NewUser(out int uid, out string email, string city = "Lahore")
    {
        email = Browser.Unique("u") + "@example.com";
        var visitor = new Browser(8081);
        visitor.Post("/Home/AddUser", ("FName", "F" + email), ("LName", "Last"), ("Email", email), ("Password", "pw"), ("City", city));
        // Registration answers with a page carrying the DoSignin form, and only then is the
        // account signed in.
        Assert.Contains("/Home/DoSignin", visitor.Page);
        var user = SignIn(email, "pw");
        Assert.Equal("/User/Index", user.Path);
        uid = (int)Db("SELECT \"UID\" FROM \"Users\" WHERE \"Email\" = $1", email);
        return user;
    }

    private static Browser Admin()
    {
        // Both credentials are read from the AdminWebs table on every call rather than written
        // into the test.
        var admin = SignIn((string)Db("SELECT \"EMAIL\" FROM \"AdminWebs\""), (string)Db("SELECT \"PASSWORD\" FROM \"AdminWebs\""));
        Assert.Equal("/Admin/Index", admin.Path);
        return admin;
    }

    /// <summary>
    /// Posts a status through the profile form; with no picture the file part goes with an empty
    /// file name and null content. UserID is sent as given, which lets a test check that a forged
    /// value is not used.
    /// </summary>
    private static void Post(Browser user, int uid, string subject, string privacy, byte[] picture = null) =>
        user.PostFile("/User/AddPostFromFoam", "picture", picture == null ? "" : "p.jpg", picture,
            ("Subject", subject), ("Status", "status of " + subject), ("UserID", uid.ToString()), ("Privacy", privacy));

    [Fact]
    public void RegisterThenSignInAndOut()
    {
        var user = NewUser(out _, out var email);
        // Registration stamps RDate on the new row.
        Assert.NotNull(Db("SELECT \"RDate\" FROM \"Users\" WHERE \"Email\" = $1", email));
        var again = new Browser(8081);
        // A second registration with the same e-mail returns to the form and leaves a single row.
        again.Post("/Home/AddUser", ("FName", "Other"), ("LName", "Last"), ("Email", email), ("Password", "x"), ("City", "y"));
        Assert.Contains("action=\"/Home/AddUser\"", again.Page);
        Assert.Equal(1L, Db("SELECT count(*) FROM \"Users\" WHERE \"Email\" = $1", email));
        // This site's check takes UserName (the e-mail) and answers true when it is taken.
        Assert.Equal("true", again.Get("/Home/CheckUserName?UserName=" + email));
        Assert.Equal("false", again.Get("/Home/CheckUserName?UserName=nobody" + email));
        Assert.Contains("/Home/DoSignin", SignIn(email, "wrong").Page);
        user.Get("/User/LoggoutUser");
        // After logging out, the old session is sent from /User/Index to /Home/SignIn.
        user.Get("/User/Index");
        Assert.Equal("/Home/SignIn", user.Path);
    }

    [Fact]
    public void SaveAPicAgainstThisUserCopiesTheDefaultPictureForTheNextUser()
    {
        // Two users are made so that uid is the newest UID; the endpoint is then expected to write
        // fk.png for the next UID, e.g. uid 41 gives DPs/42.jpg.
        var earlier = NewUser(out _, out _);
        NewUser(out var uid, out _);
        // An uploaded picture puts a non-default file in DPs, so copying it instead of fk.png
        // would fail the comparison below.
        earlier.PostFile("/User/SaveInDP", "picture", "me.jpg", Picture);
        var next = Path.Combine(Images, "DPs", (uid + 1) + ".jpg");
        // Deleted first so the file compared below can only have come from this request.
        File.Delete(next);
        new Browser(8081).Get("/Home/saveAPicAgainstThisUser");
        Assert.Equal(File.ReadAllBytes(Path.Combine(Images, "fk.png")), File.ReadAllBytes(next));
    }

    [Fact]
    public void PostsShowByPrivacyOnProfilesAndTheFeed()
    {
        var author = NewUser(out var a, out _);
        var friend = NewUser(out var f, out _);
        var stranger = NewUser(out var s, out _);
        // An empty prefix gives a bare unique tag, appended to each subject so every match below
        // is this test's own post.
        var tag = Browser.Unique("");
        // Only the public post carries a picture, and posting lands on /User/profile.
        Post(author, a, "public" + tag, "Public", Picture);
        Assert.Equal("/User/profile", author.Path);
        Post(author, a, "friends" + tag, "Friends");
        Post(author, a, "private" + tag, "Private");
        var pid = (int)Db("SELECT \"PID\" FROM \"ProfileDatas\" WHERE \"Subject\" = $1", "public" + tag);
        var image = (string)Db("SELECT \"Image\" FROM \"ProfileDatas\" WHERE \"PID\" = $1", pid);
        // The stored Image path, resolved under the site folder, holds exactly the uploaded bytes.
        Assert.Equal(Picture, Saved(image));
        Assert.Contains($"src=\"{image}\"", author.Get("/User/profile"));
        // The private post was made later yet appears first, so the profile lists newest first.
        Assert.True(author.Page.IndexOf("private" + tag) < author.Page.IndexOf("public" + tag));
        // After linking, the friend sees Public and Friends posts both on his feed and on the
        // author's profile, but never Private ones.
        friend.Get("/User/AddLinkInDB/" + a);
        foreach (var page in new[] { "/User/Index", "/User/VisitSomeOnesProfile/" + a })
        {
            friend.Get(page);
            Assert.Contains("public" + tag, friend.Page);
            Assert.Contains("friends" + tag, friend.Page);
            Assert.DoesNotContain("private" + tag, friend.Page);
        }
        // The author sees his own private post in both places.
        Assert.Contains("private" + tag, author.Get("/User/Index"));
        Assert.Contains("private" + tag, author.Get("/User/VisitSomeOnesProfile/" + a));
        // A stranger sees only public posts on the profile, and the author's posts don't reach the
        // stranger's own feed at all.
        stranger.Get("/User/VisitSomeOnesProfile/" + a);
        Assert.Contains("public" + tag, stranger.Page);
        Assert.DoesNotContain("friends" + tag, stranger.Page);
        Assert.DoesNotContain("public" + tag, stranger.Get("/User/Index"));
        Assert.Contains("There is no such user", stranger.Get("/User/VisitSomeOnesProfile/999999"));
        // The stranger posts with the author's UID in UserID, but the row is stored under the
        // stranger's UID s.
        Post(stranger, a, "forged" + tag, "Public");
        Assert.Equal(s, Db("SELECT \"UserID\" FROM \"ProfileDatas\" WHERE \"Subject\" = $1", "forged" + tag));
        // A friend's delete request leaves the row in place; only the author's removes the post
        // from the page.
        friend.Get("/User/DeletePostInDB/" + pid);
        Assert.NotNull(Db("SELECT \"PID\" FROM \"ProfileDatas\" WHERE \"PID\" = $1", pid));
        author.Get("/User/DeletePostInDB/" + pid);
        Assert.DoesNotContain("public" + tag, author.Page);
    }

    [Fact]
    public void ACommentShowsOnTheFeedWithItsAuthor()
    {
        var author = NewUser(out var a, out _);
        var reader = NewUser(out _, out var readerEmail);
        var subject = Browser.Unique("post");
        Post(author, a, subject, "Public");
        // The reader links to the author before commenting on the author's post.
        reader.Get("/User/AddLinkInDB/" + a);
        var pid = (int)Db("SELECT \"PID\" FROM \"ProfileDatas\" WHERE \"Subject\" = $1", subject);
        reader.Post("/User/AddNewComment", ("PID", pid.ToString()), ("Statement", "well said " + subject));
        Assert.Equal("/User/Index", reader.Path);
        // The author's feed shows the commenter's first and last name followed by " (", together
        // with the comment text.
        Assert.Contains($"F{readerEmail} Last (", author.Get("/User/Index"));
        Assert.Contains("well said " + subject, author.Page);
    }

    [Fact]
    public void ProfilePictureAndCoverAreUploaded()
    {
        var user = NewUser(out var uid, out _);
        user.PostFile("/User/SaveInDP", "picture", "me.jpg", Picture);
        user.PostFile("/User/SaveInDPCover", "picture", "cover.jpg", new byte[] { 1, 2 });
        Assert.Equal("/User/profile", user.Path);
        // Picture and cover are stored as DPs/<uid>.jpg and Cover/<uid>.jpg whatever the uploaded
        // name, and the Users row keeps the site-relative paths.
        Assert.Equal($"/Content/Images/DPs/{uid}.jpg", Db("SELECT \"Dp\" FROM \"Users\" WHERE \"UID\" = $1", uid));
        Assert.Equal($"/Content/Images/Cover/{uid}.jpg", Db("SELECT \"Cover\" FROM \"Users\" WHERE \"UID\" = $1", uid));
        Assert.Equal(Picture, File.ReadAllBytes(Path.Combine(Images, "DPs", uid + ".jpg")));
        Assert.Equal(new byte[] { 1, 2 }, File.ReadAllBytes(Path.Combine(Images, "Cover", uid + ".jpg")));
    }

    [Fact]
    public void LinksAreMadeSearchedAndRemoved()
    {
        // A unique city groups b and c apart from all other users, so a city search can only
        // return them.
        var city = Browser.Unique("City");
        var user = NewUser(out var a, out _);
        NewUser(out var b, out var bEmail, city);
        NewUser(out _, out var cEmail, city);
        // AddNewLink lists users not yet linked; after linking, b drops off that list and appears
        // under ViewLinks.
        Assert.Contains(bEmail, user.Get("/User/AddNewLink"));
        user.Get("/User/AddLinkInDB/" + b);
        Assert.Equal("/User/AddNewLink", user.Path);
        Assert.DoesNotContain(bEmail, user.Page);
        Assert.Contains(bEmail, user.Get("/User/ViewLinks"));
        // The link row has the target b as LinkOf and the asking user a as LinkWith.
        Assert.Equal(1L, Db("SELECT count(*) FROM \"Links\" WHERE \"LinkOf\" = $1 AND \"LinkWith\" = $2", b, a));
        // Searching by city or by b's first name finds the linked b but not the unlinked c;
        // SearchUsersAddNew is the reverse, listing c and not b.
        foreach (var search in new[] { city, "F" + bEmail })
        {
            Assert.Contains(bEmail, user.Get("/User/SearchUsers?SearchString=" + Uri.EscapeDataString(search)));
            Assert.DoesNotContain(cEmail, user.Page);
        }
        Assert.Contains(cEmail, user.Get("/User/SearchUsersAddNew?SearchString=" + city));
        Assert.DoesNotContain(bEmail, user.Page);
        // RemoveALink offers a DeleteLinkFromDB link per linked user, and following it deletes the
        // row.
        Assert.Contains("/User/DeleteLinkFromDB/" + b, user.Get("/User/RemoveALink"));
        user.Get("/User/DeleteLinkFromDB/" + b);
        Assert.DoesNotContain(bEmail, user.Get("/User/ViewLinks"));
        Assert.Equal(0L, Db("SELECT count(*) FROM \"Links\" WHERE \"LinkOf\" = $1 AND \"LinkWith\" = $2", b, a));
    }

    [Fact]
    public void AMessageIsSentAndSeenByItsReceiver()
    {
        var sender = NewUser(out var s, out _);
        var receiver = NewUser(out var r, out var rEmail);
        // The sender links to the receiver first so the receiver appears in the Chat list.
        sender.Get("/User/AddLinkInDB/" + r);
        Assert.Contains(rEmail, sender.Get("/User/Chat"));
        var text = Browser.Unique("hello");
        // Sending redirects to the chat with that receiver, which shows the text.
        sender.Post("/User/SaveMessageInDB", ("ReceiverID", r.ToString()), ("Statement", text));
        Assert.Equal("/User/LoadChatWithSpecificLink/" + r, sender.Path);
        Assert.Contains(text, sender.Page);
        sender.PostFile("/User/SaveMessagePicInDP", "picture", "m.jpg", Picture, ("ReceiverID", r.ToString()));
        // Text-only messages store MsgImage as "NO", so the sender's picture message is the only
        // row of s with another value.
        var image = (string)Db("SELECT \"MsgImage\" FROM \"Messages\" WHERE \"SenderID\" = $1 AND \"MsgImage\" <> $2", s, "NO");
        Assert.Contains($"src=\"{image}\"", sender.Page);
        Assert.Equal(Picture, Saved(image));
        // Seen stays null until the receiver reads the chat.
        Assert.Null(Db("SELECT \"Seen\" FROM \"Messages\" WHERE \"Statement\" = $1", text));
        // another chat's picture comes next, then reading the chat marks the earlier picture seen (an UPDATE)
        NewUser(out _, out _).PostFile("/User/SaveMessagePicInDP", "picture", "o.jpg", new byte[] { 3 }, ("ReceiverID", s.ToString()));
        var other = (string)Db("SELECT \"MsgImage\" FROM \"Messages\" WHERE \"ReceiverID\" = $1 AND \"MsgImage\" <> $2", s, "NO");
        Assert.Contains(text, receiver.Get("/User/LoadChatWithSpecificLink/" + s));
        Assert.Equal("YES", Db("SELECT \"Seen\" FROM \"Messages\" WHERE \"MsgImage\" = $1", image));
        receiver.PostFile("/User/SaveMessagePicInDP", "picture", "r.jpg", new byte[] { 4 }, ("ReceiverID", s.ToString()));
        var reply = (string)Db("SELECT \"MsgImage\" FROM \"Messages\" WHERE \"SenderID\" = $1", r);
        // Each picture message gets its own file, and later uploads leave the earlier files as
        // they were.
        Assert.Equal(new byte[] { 3 }, Saved(other));
        Assert.Equal(new byte[] { 4 }, Saved(reply));
        // The receiver's chat lists messages oldest first: the text, then the sender's picture,
        // then the reply.
        Assert.True(receiver.Page.IndexOf(text) < receiver.Page.IndexOf(image) && receiver.Page.IndexOf(image) < receiver.Page.IndexOf(reply));
    }

    [Fact]
    public void RandomChatListsOtherUsersOnceAndKeepsTheirLinks()
    {
        var user = NewUser(out var uid, out _);
        NewUser(out var other, out _);
        while ((long)Db("SELECT count(*) FROM \"Users\"") < 22) NewUser(out _, out _);
        // every user but one has had his twenty random chats
        Db("INSERT INTO \"RandChatLinks\" (\"LinkOf\", \"LinkWith\", \"DateTime\") SELECT \"UID\", \"UID\", now() FROM \"Users\", generate_series(1, 20) WHERE \"UID\" <> $1", other);
        user.Get("/User/RandomChat");
        // The page must hold exactly one chat link, to other, and the visit records one link row
        // in each direction.
        Assert.Single(System.Text.RegularExpressions.Regex.Matches(user.Page, "/User/LoadChatWithSpecificLink/[0-9]+\""));
        Assert.Contains("/User/LoadChatWithSpecificLink/" + other + "\"", user.Page);
        foreach (var (of, with) in new[] { (uid, other), (other, uid) })
            Assert.Equal(1L, Db("SELECT count(*) FROM \"RandChatLinks\" WHERE \"LinkOf\" = $1 AND \"LinkWith\" = $2", of, with));
    }

    [Fact]
    public void AConversationIsCreatedJoinedWrittenInAndLeft()
    {
        var owner = NewUser(out var o, out _);
        var member = NewUser(out var m, out var memberEmail);
        var name = Browser.Unique("talk");
        // Creating a conversation with a picture lands on /User/Conversation, which lists it with
        // its stored image path.
        owner.PostFile("/User/AddConversation", "picture", "c.jpg", Picture, ("ConvoName", name));
        Assert.Equal("/User/Conversation", owner.Path);
        Assert.Contains(name, owner.Page);
        var id = (int)Db("SELECT \"ConversationID\" FROM \"Conversations\" WHERE \"ConvoName\" = $1", name);
        var image = (string)Db("SELECT \"ConvoImage\" FROM \"Conversations\" WHERE \"ConvoName\" = $1", name);
        Assert.Contains($"src=\"{image}\"", owner.Page);
        Assert.Equal(Picture, Saved(image));
        // The page reports each outcome as text: added, already existing, or unknown e-mail.
        owner.Post($"/User/AddMemberToConvo/{id}", ("frndEmail", memberEmail));
        Assert.Contains("has Been Added", owner.Page);
        owner.Post($"/User/AddMemberToConvo/{id}", ("frndEmail", memberEmail));
        Assert.Contains("Already Exists", owner.Page);
        owner.Post($"/User/AddMemberToConvo/{id}", ("frndEmail", "nobody" + memberEmail));
        Assert.Contains("doesnt Exist", owner.Page);
        // SenderID is posted as 0, yet the row is stored under the owner's UID o, as the query
        // below finds it by o.
        owner.PostFile("/User/SaveCMessageInDB", "picture", "o.jpg", new byte[] { 5 }, ("SenderID", "0"), ("ConvoID", id.ToString()), ("Statement", "hi " + name));
        Assert.Equal("/User/LoadSpecificConversation/" + id, owner.Path);
        var first = (string)Db("SELECT \"MsgImage\" FROM \"CMessages\" WHERE \"ConvoID\" = $1 AND \"SenderID\" = $2", id, o);
        Assert.Contains(name, member.Get("/User/Conversation"));
        var stranger = NewUser(out var st, out var strangerEmail);
        // A non-member opening the conversation doesn't see its messages.
        Assert.DoesNotContain("hi " + name, stranger.Get("/User/LoadSpecificConversation/" + id));
        // Neither a visitor nor a non-member can add anyone, and the stranger stays without
        // ConvoLinks rows after each attempt.
        foreach (var adder in new[] { new Browser(8081), stranger })
        {
            adder.Post($"/User/AddMemberToConvo/{id}", ("frndEmail", strangerEmail));
            Assert.Equal(0L, Db("SELECT count(*) FROM \"ConvoLinks\" WHERE \"UserID\" = $1", st));
        }
        // A non-member's message is not stored.
        stranger.PostFile("/User/SaveCMessageInDB", "picture", "", null, ("SenderID", "0"), ("ConvoID", id.ToString()), ("Statement", "spam"));
        Assert.Equal(0L, Db("SELECT count(*) FROM \"CMessages\" WHERE \"SenderID\" = $1", st));
        // The member's message lands on the conversation page, which shows both picture messages
        // and the owner's text.
        member.PostFile("/User/SaveCMessageInDB", "picture", "p.jpg", Picture, ("SenderID", "0"), ("ConvoID", id.ToString()), ("Statement", "pic"));
        Assert.Contains("hi " + name, member.Page);
        var second = (string)Db("SELECT \"MsgImage\" FROM \"CMessages\" WHERE \"ConvoID\" = $1 AND \"SenderID\" = $2", id, m);
        Assert.Contains($"src=\"{first}\"", member.Page);
        Assert.Contains($"src=\"{second}\"", member.Page);
        Assert.Equal(new byte[] { 5 }, Saved(first));
        Assert.Equal(Picture, Saved(second));
        // Leaving removes the conversation from the member's list only; the owner still has it.
        member.Get("/User/DeleteConversationLinkFromDB/" + id);
        Assert.Equal("/User/LeaveAConversation", member.Path);
        Assert.DoesNotContain(name, member.Get("/User/Conversation"));
        Assert.Contains(name, owner.Get("/User/Conversation"));
    }

    [Fact]
    public void TheAdminChangesTheAboutTextLogoAndTheme()
    {
        var admin = Admin();
        // The current about text, logo and theme are kept so the finally block can restore them
        // even if an assertion fails; SaveAPicAgainstThisUser compares against fk.png.
        var about = (string)Db("SELECT \"ABOUT\" FROM \"AdminWebs\"");
        var logo = File.ReadAllBytes(Path.Combine(Images, "1a.jpg"));
        var theme = File.ReadAllBytes(Path.Combine(Images, "fk.png"));
        try
        {
            var text = Browser.Unique("about");
            Assert.Contains("UpdatedAbout", admin.Get("/Admin/EditWebInfo"));
            admin.Post("/Admin/UpdateWebInfoInDB", ("UpdatedAbout", text));
            Assert.Equal("/Admin/About", admin.Path);
            Assert.Contains(text, admin.Page);
            Assert.Contains(text, new Browser(8081).Get("/Home/About"));
            Assert.Contains("/Admin/SaveInDPLogo", admin.Get("/Admin/ChangeLogo"));
            admin.PostFile("/Admin/SaveInDPLogo", "picture", "logo.jpg", Picture);
            Assert.Contains("/Admin/SaveInDPTheme", admin.Get("/Admin/ChangeTheme"));
            admin.PostFile("/Admin/SaveInDPTheme", "picture", "theme.png", new byte[] { 7 });
            // The logo upload replaces 1a.jpg and the theme upload replaces fk.png, whatever the
            // uploaded file names.
            Assert.Equal(Picture, File.ReadAllBytes(Path.Combine(Images, "1a.jpg")));
            Assert.Equal(new byte[] { 7 }, File.ReadAllBytes(Path.Combine(Images, "fk.png")));
        }
        finally
        {
            admin.Post("/Admin/UpdateWebInfoInDB", ("UpdatedAbout", about));
            File.WriteAllBytes(Path.Combine(Images, "1a.jpg"), logo);
            File.WriteAllBytes(Path.Combine(Images, "fk.png"), theme);
        }
        // After LoggoutAdmin every listed admin page redirects to /Home/SignIn.
        admin.Get("/Admin/LoggoutAdmin");
        foreach (var page in new[] { "EditWebInfo", "ChangeLogo", "ChangeTheme", "AddNewUser", "ViewUsers", "RemoveUsers" })
        {
            admin.Get("/Admin/" + page);
            Assert.Equal("/Home/SignIn", admin.Path);
        }
    }

    [Fact]
    public void TheAdminAddsAndListsUsers()
    {
        var admin = Admin();
        var email = Browser.Unique("added") + "@example.com";
        admin.Get("/Admin/AddNewUser");
        admin.Post("/Admin/AddUser", ("FName", "Added"), ("LName", "User"), ("Email", email), ("Password", "pw"), ("City", "Multan"));
        Assert.Contains("User Added User Registered Successfully", admin.Page);
        // A second add with the same e-mail is refused with a message naming it; the expected text
        // has two spaces after the colon.
        admin.Post("/Admin/AddUser", ("FName", "Added"), ("LName", "Again"), ("Email", email), ("Password", "pw"), ("City", "Multan"));
        Assert.Contains($"This Email ID:  {email} Already Exists", admin.Page);
        Assert.Contains(email, admin.Get("/Admin/ViewUsers"));
    }

    [Fact]
    public void RemovingAUserRemovesHisData()
    {
        var user = NewUser(out var uid, out var email);
        var member = NewUser(out var other, out var otherEmail);
        // These steps give the user rows in every table the removal must clear: a link, a message,
        // a post, a comment, and an owned conversation with a member and a message.
        user.Get("/User/AddLinkInDB/" + other);
        user.Post("/User/SaveMessageInDB", ("ReceiverID", other.ToString()), ("Statement", "bye"));
        Post(user, uid, "last words", "Public");
        var pid = (int)Db("SELECT \"PID\" FROM \"ProfileDatas\" WHERE \"UserID\" = $1", uid);
        user.Post("/User/AddNewComment", ("PID", pid.ToString()), ("Statement", "mine"));
        user.PostFile("/User/AddConversation", "picture", "", null, ("ConvoName", "gone"));
        var gone = (int)Db("SELECT \"ConversationID\" FROM \"Conversations\" WHERE \"OwnerID\" = $1", uid);
        user.Post($"/User/AddMemberToConvo/{gone}", ("frndEmail", otherEmail));
        user.PostFile("/User/SaveCMessageInDB", "picture", "", null, ("SenderID", "0"), ("ConvoID", gone.ToString()), ("Statement", "last"));
        var kept = Browser.Unique("kept");
        // The member owns a separate conversation, used to check that settling dead conversations
        // leaves it alone.
        member.PostFile("/User/AddConversation", "picture", "", null, ("ConvoName", kept));
        var admin = Admin();
        Assert.Contains("/Admin/RemoveUserFromInDB/" + uid, admin.Get("/Admin/RemoveUsers"));
        // Removal reports success by the user's full name and drops him from the RemoveUsers list.
        admin.Get("/Admin/RemoveUserFromInDB/" + uid);
        Assert.Contains($"User F{email} Last Has been Successfully Removed", admin.Page);
        Assert.DoesNotContain($"/Admin/RemoveUserFromInDB/{uid}\"", admin.Page);
        // Each entry is a table and WHERE clause finished with " = $1" below, e.g. Links WHERE
        // LinkOf = $1 OR LinkWith = $1, with $1 bound to uid.
        foreach (var table in new[] { "\"Users\" WHERE \"UID\"", "\"Links\" WHERE \"LinkOf\" = $1 OR \"LinkWith\"",
            "\"Messages\" WHERE \"SenderID\" = $1 OR \"ReceiverID\"", "\"ProfileDatas\" WHERE \"UserID\"",
            "\"Commentas\" WHERE \"UserID\"", "\"Conversations\" WHERE \"OwnerID\"", "\"ConvoLinks\" WHERE \"UserID\"" })
        {
            Assert.Equal(0L, Db($"SELECT count(*) FROM {table} = $1", uid));
        }
        // DeadConvoesSettle must clear the member links and messages of the removed user's
        // conversation, while the member's own conversation stays listed.
        Assert.Contains("Dead Conversations Have been Successfully Settled", admin.Get("/Admin/DeadConvoesSettle"));
        Assert.Equal(0L, Db("SELECT (SELECT count(*) FROM \"ConvoLinks\" WHERE \"ConvoID\" = $1) + (SELECT count(*) FROM \"CMessages\" WHERE \"ConvoID\" = $1)", gone));
        Assert.Contains(kept, member.Get("/User/Conversation"));
    }
}
