/*
 * Entity for a comment on an image, whose nullable Uid and Iid keys go with the User and Image
 * navigation properties.
 */
namespace fp.Models
{
    using System;
    
    public class Comment
    {
        public int Id { get; set; }
        public Nullable<int> Uid { get; set; }
        public Nullable<int> Iid { get; set; }
        public string Type { get; set; }
        public string Category { get; set; }
        public string UComment { get; set; }
    
        public virtual User User { get; set; }
        public virtual Image Image { get; set; }
    }
}
