/*
 * Each fare ties one Service to an arrival city, with a bus type and a price stored as text. Its
 * Schedules collection holds the timetable rows that refer to it.
 */
namespace CC.Models
{
    using System;
    using System.Collections.Generic;
    
    public partial class Fare
    {
        public Fare()
        {
            // Starts the collection empty, so a new fare can take schedules before any are loaded.
            this.Schedules = new HashSet<Schedule>();
        }
    
        public int Id { get; set; }
        public string Departure { get; set; }
        public string Arrival { get; set; }
        public int ServiceID { get; set; }
        public string Type { get; set; }
        public string Fareof { get; set; }
    
        public virtual ICollection<Schedule> Schedules { get; set; }
        public virtual Service Service { get; set; }
    }
}
