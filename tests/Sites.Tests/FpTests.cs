/*
 * Drives the fp site on port 8080 through Browser sessions and checks each outcome twice: by the
 * path and page the browser ends on, and by querying the fp database directly with Browser.Scalar.
 * SignedUpUser, Admin and AddImage build the state most tests need: a signed-in user with its row
 * Id, an admin session, and an image row in a given category and type. The tests then act against
 * that state. Names and picture values come from Browser.Unique, so rows made by a test can be
 * found by name without clashing with rows from other tests or runs. No test removes the rows it
 * makes unless deleting is what it checks.
 */
using Xunit;

namespace Sites.Tests;

// The fp site (interior design) on port 8080.
public class FpTests
{
    /// <summary>
    /// Uploaded as the sign-up picture; the tests only check that a file of the sent name appears,
    /// never its content.
    /// </summary>
    private static readonly byte[] Picture = { 0x89, 0x50, 0x4E, 0x47 };

    /// <summary>
    /// Registers a new account with an uploaded picture, signs it in and returns that session,
    /// handing back the unique name and the Users row Id. Sign-up must land on /Account/SignIn
    /// before the login is posted. The login result itself is not asserted here, so tests that care
    /// check user.Path themselves.
    /// </summary>
    private static Browser SignedUpUser(out string name, out int id)
    {
        name = Browser.Unique("user");
        var user = new Browser(8080);
        user.PostFile("/Account/NewUser", "picture", name + ".png", Picture,
            ("Name", name), ("Password", "secret"), ("Email", name + "@example.com"), ("Address", "Main street"));
        Assert.Equal("/Account/SignIn", user.Path);
        user.Post("/Account/login", ("Name", name), ("Password", "secret"));
        // If sign-up created no row, Scalar yields null and the unboxing cast throws, failing the
        // calling test.
        id = (int)Browser.Scalar("fp", "SELECT \"Id\" FROM \"Users\" WHERE \"Name\" = $1", name);
        return user;
    }

    /// <summary>
    /// Signs in with an admin account the site already holds; landing on /Admin/Index is what tells
    /// this login apart from a user's, which lands on /Home/Projects.
    /// </summary>
    private static Browser Admin()
    {
        var admin = new Browser(8080);
        admin.Post("/Account/login", ("Name", "admin"), ("Password", "admin"));
        Assert.Equal("/Admin/Index", admin.Path);
        return admin;
    }

    /// <summary>
    /// Adds an Images row through the admin form and returns its Id, looked up by the picture
    /// string. Callers must therefore pass a picture value no other row has, which they build with
    /// Browser.Unique. The category is passed as the site stores it, e.g. "DinningRoom" for pages
    /// reached under /DiningRoom.
    /// </summary>
    private static int AddImage(Browser admin, string category, string type, string picture)
    {
        admin.Post("/Admin/AddType1", ("Category", category), ("Type", type), ("Picture", picture));
        Assert.Equal("/Admin/ViewType", admin.Path);
        return (int)Browser.Scalar("fp", "SELECT \"Id\" FROM \"Images\" WHERE \"Picture\" = $1", picture);
    }

    [Fact]
    public void SignUpKeepsThePictureAndSignInLandsOnProjects()
    {
        var user = SignedUpUser(out var name, out _);
        // The upload is stored under src/FP/Files by the file name sent, and a fresh account gets
        // Type "User".
        Assert.True(File.Exists(Path.Combine(Browser.Root, "src/FP/Files", name + ".png")));
        Assert.Equal("/Home/Projects", user.Path);
        Assert.Contains(name, user.Get("/Account/Index"));
        Assert.Equal("User", Browser.Scalar("fp", "SELECT \"Type\" FROM \"Users\" WHERE \"Name\" = $1", name));
        // a picture chosen with its folder (a folder upload names it "album/...") is kept in Files by its own name
        new Browser(8080).PostFile("/Account/NewUser", "picture", "album/" + name + "b.png", Picture,
            ("Name", name + "b"), ("Password", "secret"), ("Email", name + "@example.com"), ("Address", "Main street"));
        // Only the last segment of "album/<name>b.png" survives, both on disk and in the image
        // column.
        Assert.True(File.Exists(Path.Combine(Browser.Root, "src/FP/Files", name + "b.png")));
        Assert.Equal(name + "b.png", Browser.Scalar("fp", "SELECT image FROM \"Users\" WHERE \"Name\" = $1", name + "b"));
    }

    [Fact]
    public void CheckUserNameAnswersWhetherANameIsTaken()
    {
        var visitor = new Browser(8080);
        // The endpoint answers with the bare text true or false, true meaning the name already
        // exists (admin is expected to).
        Assert.Equal("true", visitor.Get("/Account/CheckUserName?Name=admin"));
        Assert.Equal("false", visitor.Get("/Account/CheckUserName?Name=" + Browser.Unique("nobody")));
    }

    [Fact]
    public void AWrongPasswordReturnsToSignIn()
    {
        var visitor = new Browser(8080);
        visitor.Post("/Account/login", ("Name", "admin"), ("Password", "wrong"));
        // A failed login stays on /Account/login and shows its form again.
        Assert.Equal("/Account/login", visitor.Path);
        Assert.Contains("action=\"/Account/login\"", visitor.Page);
    }

    [Fact]
    public void LogoutEndsTheSession()
    {
        var user = SignedUpUser(out _, out _);
        user.Get("/Account/logout");
        Assert.Equal("/", user.Path);
        // After logout a protected page sends the same session to sign-in, so the session no
        // longer authenticates.
        user.Get("/Home/Projects");
        Assert.Equal("/Account/SignIn", user.Path);
    }

    [Fact]
    public void ContactUserStoresTheContact()
    {
        var visitor = new Browser(8080);
        var name = Browser.Unique("contact");
        // This form uses lower-case field names with underscores, unlike the account forms; the
        // row is found by its unique name plus phone.
        visitor.Post("/Home/ContactUser", ("name", name), ("phone_number", "555"), ("email", "a@b.c"), ("comment", "call me"));
        Assert.Equal("/Home/Index", visitor.Path);
        Assert.Equal("call me", Browser.Scalar("fp", "SELECT \"Comment\" FROM \"Contacts\" WHERE \"Name\" = $1 AND \"PhoneNumber\" = $2", name, "555"));
    }

    [Fact]
    public void ProjectPagesNeedASignedInUser()
    {
        var visitor = new Browser(8080);
        // Each page is tried with no session, and every one must redirect to /Account/SignIn.
        foreach (var page in new[] { "/Project/living_room", "/Project/dining_room", "/Project/bathroom", "/Project/toned_bedroom", "/LivingRoom/Index" })
        {
            visitor.Get(page);
            Assert.Equal("/Account/SignIn", visitor.Path);
        }
        // Once signed in, the project pages render and link on to the room galleries.
        var user = SignedUpUser(out _, out _);
        Assert.Contains("/BedRoom/Interior", user.Get("/Project/toned_bedroom"));
        Assert.Contains("/DiningRoom/Furniture", user.Get("/Project/dining_room"));
    }

    [Fact]
    public void AGalleryListsOnlyItsCategoryAndType()
    {
        var admin = Admin();
        // Picture values begin with a slash and are unique, so a Contains match on a page can only
        // be this image.
        var dining = Browser.Unique("/dining") + ".jpg";
        var bath = Browser.Unique("/bath") + ".jpg";
        // The test relies on /DiningRoom/Furniture listing rows stored under category
        // "DinningRoom".
        AddImage(admin, "DinningRoom", "Furniture", dining);
        AddImage(admin, "BathRoom", "Interior", bath);
        var user = SignedUpUser(out _, out _);
        Assert.Contains(dining, user.Get("/DiningRoom/Furniture"));
        // user.Page still holds the /DiningRoom/Furniture response, so this checks that same page.
        Assert.DoesNotContain(bath, user.Page);
        Assert.DoesNotContain(dining, user.Get("/DiningRoom/Interior"));
        Assert.Contains(bath, user.Get("/BathRoom/Interior"));
        // Same type but another category, so the gallery has to filter on both fields.
        Assert.DoesNotContain(bath, user.Get("/BedRoom/Interior"));
    }

    [Fact]
    public void ACommentIsAddedShownAndDeleted()
    {
        var image = AddImage(Admin(), "BedRoom", "Furniture", Browser.Unique("/bed") + ".jpg");
        var user = SignedUpUser(out var name, out _);
        var text = Browser.Unique("nice");
        // The comment is tied to the image through its Id, posted as Iid.
        user.Post("/BedRoom/AddComment", ("Iid", image.ToString()), ("Comment", text));
        Assert.Contains(text, user.Get("/BedRoom/Furniture"));
        // CommentsView redirects to /Project/Comments, which lists the comment with its author's
        // name.
        user.Get("/BedRoom/CommentsView");
        Assert.Equal("/Project/Comments", user.Path);
        Assert.Contains(name, user.Page);
        Assert.Contains(text, user.Page);
        var comment = (int)Browser.Scalar("fp", "SELECT \"Id\" FROM \"Comments\" WHERE \"UComment\" = $1", text);
        // Delete1 takes the Comments row Id, not the image Id; the page returned afterwards must
        // lack the text and the row must be gone.
        user.Get("/BedRoom/Delete1/" + comment);
        Assert.DoesNotContain(text, user.Page);
        Assert.Null(Browser.Scalar("fp", "SELECT \"Id\" FROM \"Comments\" WHERE \"Id\" = $1", comment));
    }

    /// <summary>
    /// Each row gives the room used in URLs, the category stored by AddImage, and where AddComment
    /// lands: LivingRoom returns to its Furniture gallery, the others go to /Home/Index.
    /// </summary>
    [Theory]
    [InlineData("LivingRoom", "LivingRoom", "/LivingRoom/Furniture")]
    [InlineData("BedRoom", "BedRoom", "/Home/Index")]
    [InlineData("BathRoom", "BathRoom", "/Home/Index")]
    [InlineData("DiningRoom", "DinningRoom", "/Home/Index")]
    public void ARoomDeletesOnlyTheUsersOwnComment(string room, string category, string landing)
    {
        var image = AddImage(Admin(), category, "Furniture", Browser.Unique("/" + room) + ".jpg");
        var author = SignedUpUser(out _, out _);
        var text = Browser.Unique("mine");
        author.Post($"/{room}/AddComment", ("Iid", image.ToString()), ("Comment", text));
        Assert.Equal(landing, author.Path);
        Assert.Contains(text, author.Get($"/{room}/Furniture"));
        var comment = (int)Browser.Scalar("fp", "SELECT \"Id\" FROM \"Comments\" WHERE \"UComment\" = $1", text);
        var visitor = new Browser(8080);
        // Every room action, including a GET to AddComment and the delete, must send a visitor
        // with no session to sign-in.
        foreach (var page in new[] { "/AddComment?Iid=" + image, "/AddFavourite?Iid=" + image, "/WishList", "/Delete1/" + comment })
        {
            visitor.Get("/" + room + page);
            Assert.Equal("/Account/SignIn", visitor.Path);
        }
        // A different signed-in user asks to delete the comment, and the row must survive, so
        // deletion depends on authorship and not just on being signed in.
        SignedUpUser(out _, out _).Get($"/{room}/Delete1/" + comment);
        Assert.NotNull(Browser.Scalar("fp", "SELECT \"Id\" FROM \"Comments\" WHERE \"Id\" = $1", comment));
        author.Get($"/{room}/Delete1/" + comment);
        Assert.Null(Browser.Scalar("fp", "SELECT \"Id\" FROM \"Comments\" WHERE \"Id\" = $1", comment));
    }

    [Fact]
    public void AFavouriteShowsInTheWishList()
    {
        // The wish list is checked before and after AddFavourite, so the picture's later presence
        // comes from the favourite.
        var picture = Browser.Unique("/fav") + ".jpg";
        var image = AddImage(Admin(), "DinningRoom", "Interior", picture);
        var user = SignedUpUser(out _, out _);
        Assert.DoesNotContain(picture, user.Get("/DiningRoom/WishList"));
        user.Post("/DiningRoom/AddFavourite", ("Iid", image.ToString()));
        Assert.Contains(picture, user.Get("/DiningRoom/WishList"));
        // A second user viewing the BathRoom wish list must not see it.
        Assert.DoesNotContain(picture, SignedUpUser(out _, out _).Get("/BathRoom/WishList"));
    }

    [Fact]
    public void TheAdminAddsUpdatesSearchesAndDeletesAProject()
    {
        var admin = Admin();
        var name = Browser.Unique("project");
        // The project is found by its unique name; AddFurniture and AddInterior then attach child
        // rows through the ProjectId field.
        admin.Post("/Admin/AddProject", ("Name", name), ("Description", "open plan"), ("Price", "100"));
        Assert.Equal("/Admin/Index", admin.Path);
        Assert.Contains(name, admin.Page);
        var id = (int)Browser.Scalar("fp", "SELECT \"Id\" FROM \"Projects\" WHERE \"Name\" = $1", name);
        admin.Post("/Admin/AddFurniture", ("Name", name + "sofa"), ("ProjectId", id.ToString()));
        admin.Post("/Admin/AddInterior", ("Name", name + "wall"), ("ProjectId", id.ToString()));
        Assert.Equal(id, Browser.Scalar("fp", "SELECT \"ProjectId\" FROM \"Furnitures\" WHERE \"Name\" = $1", name + "sofa"));
        Assert.Equal(id, Browser.Scalar("fp", "SELECT \"ProjectId\" FROM \"Interiors\" WHERE \"Name\" = $1", name + "wall"));
        // The update form is prefilled with the stored values as value attributes.
        Assert.Contains("value=\"open plan\"", admin.Get("/Admin/Update/" + id));
        admin.Post("/Admin/EditProject", ("Id", id.ToString()), ("Name", name), ("Description", "closed plan"), ("Price", "200"));
        Assert.Contains("closed plan", admin.Page);
        // Search takes all four fields in the query string, with the space in the description
        // percent-encoded.
        Assert.Contains("closed plan", admin.Get($"/Admin/Search?Id={id}&Name={name}&Description=closed%20plan&Price=200"));
        // Deleting a project redirects to /Admin, whose page must no longer list the name.
        admin.Get("/Admin/Delete1/" + id);
        Assert.Equal("/Admin", admin.Path);
        Assert.DoesNotContain(name, admin.Page);
    }

    [Fact]
    public void AuthorizedAdminPagesOpenForTheAdminAlone()
    {
        var admin = Admin();
        var user = SignedUpUser(out _, out _);
        var visitor = new Browser(8080);
        // The admin opens each page and stays on it, while a signed-in plain user is sent to
        // sign-in.
        foreach (var page in new[] { "/Admin/Add", "/Admin/Delete", "/Admin/AddType" })
        {
            admin.Get(page);
            Assert.Equal(page, admin.Path);
            user.Get(page);
            Assert.Equal("/Account/SignIn", user.Path);
        }
        // A second account is made only as a target; the plain user's attempt to delete it must be
        // refused and its row must remain.
        SignedUpUser(out var name, out var id);
        user.Get("/Admin/Delete3/" + id);
        Assert.Equal("/Account/SignIn", user.Path);
        Assert.NotNull(Browser.Scalar("fp", "SELECT \"Id\" FROM \"Users\" WHERE \"Name\" = $1", name));
        // A visitor posting the add form is sent to sign-in and no Images row is written.
        visitor.Post("/Admin/AddType1", ("Category", "BathRoom"), ("Type", "Furniture"), ("Picture", "/" + name));
        Assert.Equal("/Account/SignIn", visitor.Path);
        Assert.Null(Browser.Scalar("fp", "SELECT \"Id\" FROM \"Images\" WHERE \"Picture\" = $1", "/" + name));
        // Unlike the pages above, /Admin/Index opens for any signed-in user, though not for a
        // visitor.
        user.Get("/Admin/Index");
        Assert.Equal("/Admin/Index", user.Path);
        visitor.Get("/Admin/Index");
        Assert.Equal("/Account/SignIn", visitor.Path);
    }

    [Fact]
    public void ImageTypesAreAddedListedUpdatedAndDeleted()
    {
        var admin = Admin();
        var picture = Browser.Unique("/type") + ".jpg";
        var id = AddImage(admin, "BathRoom", "Furniture", picture);
        Assert.Contains(picture, admin.Page);
        // The edit form shows the stored category as a value attribute.
        Assert.Contains("value=\"BathRoom\"", admin.Get("/Admin/UpdateType/" + id));
        // EditType moves the image to BedRoom/Interior, and a fresh visitor with no session then
        // sees it in that gallery.
        admin.Post("/Admin/EditType", ("Id", id.ToString()), ("Category", "BedRoom"), ("Type", "Interior"), ("Picture", picture));
        Assert.Contains(picture, new Browser(8080).Get("/BedRoom/Interior"));
        // Delete2 removes an image row and returns to /Admin/ViewType, which must no longer list
        // it.
        admin.Get("/Admin/Delete2/" + id);
        Assert.Equal("/Admin/ViewType", admin.Path);
        Assert.DoesNotContain(picture, admin.Page);
    }

    [Fact]
    public void TheAdminDeletesAUser()
    {
        var admin = Admin();
        // The DeleteUser page holds a form posting to /Admin/Delete3; the test then calls Delete3
        // directly with the new user's Id.
        Assert.Contains("action=\"/Admin/Delete3\"", admin.Get("/Admin/DeleteUser"));
        SignedUpUser(out var name, out var id);
        admin.Get("/Admin/Delete3/" + id);
        Assert.Equal("/Admin/DeleteUser", admin.Path);
        Assert.Null(Browser.Scalar("fp", "SELECT \"Id\" FROM \"Users\" WHERE \"Name\" = $1", name));
    }
}
