/*
 * Entity linking a user to a favourite image, filled in by LivingRoomController.AddFavourite
 * through nullable uid and iid.
 */
namespace fp.Models
{
    using System;
    
    public class Favoruite
    {
        public int Id { get; set; }
        public Nullable<int> uid { get; set; }
        public Nullable<int> iid { get; set; }
    
        public virtual User User { get; set; }
        public virtual Image Image { get; set; }
    }
}
