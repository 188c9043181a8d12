/*
 * Data access behind the two LinkChat interfaces: each call opens a new LinkChatDbEntities
 * context, runs one query and returns its entity.
 */
using System.Linq;

namespace FP.Models
{
    public interface IUserRepository
    {
        User SearchForSignIn(string email, string password);
    }

    public interface IAdminRepository
    {
        AdminWeb GetAdminData();
    }

    public class UserRepository : IUserRepository
    {
        public User SearchForSignIn(string email, string password)
        {
            // Email and password must both match the same row; no match gives null.
            return new LinkChatDbEntities().Users.FirstOrDefault(u => u.Email == email && u.Password == password);
        }
    }

    public class AdminRepository : IAdminRepository
    {
        public AdminWeb GetAdminData()
        {
            return new LinkChatDbEntities().AdminWebs.First();
        }
    }
}
