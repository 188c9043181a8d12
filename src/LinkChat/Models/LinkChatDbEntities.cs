/*
 * EF6 context for the LinkChat database, opened from the connection string named
 * LinkChatDbEntities, with one set, and so one table, per entity class.
 */
namespace FP.Models
{
    using System.Data.Entity;

    public class LinkChatDbEntities : DbContext
    {
        public LinkChatDbEntities()
            : base("name=LinkChatDbEntities")
        {
        }

        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // These four keys don't follow EF's Id or type-name-plus-Id naming, so they are
            // declared here; without them, building the model fails for lack of a key.
            modelBuilder.Entity<User>().HasKey(u => u.UID);
            modelBuilder.Entity<ProfileData>().HasKey(p => p.PID);
            modelBuilder.Entity<Message>().HasKey(m => m.MID);
            modelBuilder.Entity<CMessage>().HasKey(m => m.CMID);
        }

        public virtual DbSet<User> Users { get; set; }
        public virtual DbSet<AdminWeb> AdminWebs { get; set; }
        public virtual DbSet<Link> Links { get; set; }
        public virtual DbSet<Message> Messages { get; set; }
        public virtual DbSet<Commenta> Commentas { get; set; }
        public virtual DbSet<ProfileData> ProfileDatas { get; set; }
        public virtual DbSet<RandChatLink> RandChatLinks { get; set; }
        public virtual DbSet<Conversation> Conversations { get; set; }
        public virtual DbSet<ConvoLink> ConvoLinks { get; set; }
        public virtual DbSet<CMessage> CMessages { get; set; }
    }
}
