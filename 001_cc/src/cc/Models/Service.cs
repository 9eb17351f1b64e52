/*
 * Holds one service's id, name, city and address, together with the bookings and fares linked to
 * it.
 */
namespace CC.Models
{
    using System;
    using System.Collections.Generic;
    
    public partial class Service
    {
        public Service()
        {
            // Both collections start empty rather than null, so callers can add to a new Service
            // at once.
            this.Bookings = new HashSet<Booking>();
            this.Fares = new HashSet<Fare>();
        }
    
        public int Id { get; set; }
        public string Name { get; set; }
        public string City { get; set; }
        public string Address { get; set; }
    
        public virtual ICollection<Booking> Bookings { get; set; }
        public virtual ICollection<Fare> Fares { get; set; }
    }
}
