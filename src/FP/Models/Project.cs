/*
 * Entity for a named project with description and optional price, holding collections of Furniture
 * and Interior items.
 */
namespace fp.Models
{
    using System;
    using System.Collections.Generic;
    
    public class Project
    {
        public Project()
        {
            // Empty HashSets let a new Project take items at once without null checks.
            this.Furnitures = new HashSet<Furniture>();
            this.Interiors = new HashSet<Interior>();
        }
    
        public int Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public Nullable<int> Price { get; set; }
    
        public virtual ICollection<Furniture> Furnitures { get; set; }
        public virtual ICollection<Interior> Interiors { get; set; }
    }
}
