/*
 * Timetable row with times and day stored as text, linked to at most one Fare through the nullable
 * Fare_ID.
 */
namespace CC.Models
{
    using System;
    
    public partial class Schedule
    {
        public int Id { get; set; }
        public Nullable<int> Fare_ID { get; set; }
        public string Departure_Time { get; set; }
        public string Arrival_Time { get; set; }
        public string Day { get; set; }
    
        public virtual Fare Fare { get; set; }
    }
}
