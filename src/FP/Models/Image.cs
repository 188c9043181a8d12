/*
 * Picture entity with category and type; Comments starts as an empty set, so a new Image can take
 * comments before EF loads any.
 */
namespace fp.Models
{
    using System;
    using System.Collections.Generic;

    public class Image
    {
        public Image()
        {
            this.Comments = new HashSet<Comment>();
        }

        public int Id { get; set; }
        public string Category { get; set; }
        public string Type { get; set; }
        public string Picture { get; set; }

        public virtual ICollection<Comment> Comments { get; set; }
    }
}
