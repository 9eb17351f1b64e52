/*
 * Contact numbers for one service; Service_ID may be null and links to Service.
 */
namespace CC.Models
{
    using System;
    
    public partial class Booking
    {
        public int Id { get; set; }
        public Nullable<int> Service_ID { get; set; }
        public string CellNo { get; set; }
        public string LandLine { get; set; }
    
        public virtual Service Service { get; set; }
    }
}
