/*
 * LinkChat account row with names, email, password, city, RDate, Dp and Cover; its key UID is
 * declared in LinkChatDbEntities.
 */
namespace FP.Models
{
    using System;

    public class User
    {
        public int UID { get; set; }
        public string FName { get; set; }
        public string LName { get; set; }
        public string Email { get; set; }
        public string Password { get; set; }
        public string City { get; set; }
        public DateTime RDate { get; set; }
        public string Dp { get; set; }
        public string Cover { get; set; }
    }
}
