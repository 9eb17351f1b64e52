/*
 * Entity Framework context over the four tables that CCService queries, configured by the
 * connection string named BusDatabaseEntities.
 */
namespace CC.Models
{
    using System.Data.Entity;
    using System.Data.Entity.Infrastructure;
    
    public partial class BusDatabaseEntities : DbContext
    {
        public BusDatabaseEntities()
            : base("name=BusDatabaseEntities")
        {
        }
    
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // Throwing here blocks code-first model building, so the model must come from the
            // mapping named in that connection string.
            throw new UnintentionalCodeFirstException();
        }
    
        public DbSet<Booking> Bookings { get; set; }
        public DbSet<Fare> Fares { get; set; }
        public DbSet<Schedule> Schedules { get; set; }
        public DbSet<Service> Services { get; set; }
    }
}
