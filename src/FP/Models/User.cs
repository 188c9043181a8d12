/*
 * Entity for a user account with name, password, email, address, image, type and comment text,
 * plus the comments and favourites linked to it.
 */
namespace fp.Models
{
    using System;
    using System.Collections.Generic;
    
    public class User
    {
        public User()
        {
            // Starting with empty sets lets new comments and favourites be added without null
            // checks, and Id is the value LivingRoomController compares against Comment.Uid and
            // Favoruite.uid.
            this.Comments = new HashSet<Comment>();
            this.Favoruites = new HashSet<Favoruite>();
        }
    
        public int Id { get; set; }
        public string Name { get; set; }
        public string Password { get; set; }
        public string Email { get; set; }
        public string Address { get; set; }
        public string image { get; set; }
        public string Type { get; set; }
        public string Comment { get; set; }
    
        public virtual ICollection<Comment> Comments { get; set; }
        public virtual ICollection<Favoruite> Favoruites { get; set; }
    }
}
