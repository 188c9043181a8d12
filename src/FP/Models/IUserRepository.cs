/*
 * Declares login, which takes and returns a User, and NewUser, which takes one.
 */
using System.Web;

namespace fp.Models
{
    public interface IUserRepository
    {
        User login(User u);
       void NewUser(User u);

    }
}
