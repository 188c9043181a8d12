using System.Linq;

namespace fp.Models
{
    public class UserRepository : IUserRepository
    {
        public User login(User u)
        {
            var db = new MyDatabaseEntities1();
            return db.Users.FirstOrDefault(x => x.Name == u.Name && x.Password == u.Password);
        }

        // Who signs up is a plain user; admins come with the database.
        public void NewUser(User u)
        {
            var db = new MyDatabaseEntities1();
            u.Type = "User";
            db.Users.Add(u);
            db.SaveChanges();
        }
    }
}
