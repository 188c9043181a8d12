/*
 * EF6 context for the FP database, opened from the MyDatabaseEntities1 connection string, with one
 * set per table and the comment and favourite relations set up by hand.
 */
namespace fp.Models
{
    using System.Data.Entity;

    public class MyDatabaseEntities1 : DbContext
    {
        public MyDatabaseEntities1()
            : base("name=MyDatabaseEntities1")
        {
        }

        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // HasOptional lets a comment have no user or no image, so its Uid and Iid may be null.
            modelBuilder.Entity<Comment>().HasOptional(c => c.User).WithMany(u => u.Comments).HasForeignKey(c => c.Uid);
            modelBuilder.Entity<Comment>().HasOptional(c => c.Image).WithMany(i => i.Comments).HasForeignKey(c => c.Iid);
            modelBuilder.Entity<Favoruite>().HasOptional(f => f.User).WithMany(u => u.Favoruites).HasForeignKey(f => f.uid);
            // WithMany() without an argument gives Image no list of favourites, so this link is
            // followed only from a Favoruite.
            modelBuilder.Entity<Favoruite>().HasOptional(f => f.Image).WithMany().HasForeignKey(f => f.iid);
        }

        public virtual DbSet<User> Users { get; set; }
        public virtual DbSet<Project> Projects { get; set; }
        public virtual DbSet<Furniture> Furnitures { get; set; }
        public virtual DbSet<Interior> Interiors { get; set; }
        public virtual DbSet<Image> Images { get; set; }
        public virtual DbSet<Comment> Comments { get; set; }
        public virtual DbSet<Favoruite> Favoruites { get; set; }
        public virtual DbSet<Contact> Contacts { get; set; }
    }
}
