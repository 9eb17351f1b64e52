namespace CC
{
    /// <summary>
    /// One bus schedule as GetBusSchedual answers it.
    /// </summary>
    public class BServiceData
    {
        public string DepartureCity { get; set; }
        public string DepartureTime { get; set; }
        public string ArrivalCity { get; set; }
        public string ArrivalTime { get; set; }
        public string Fare { get; set; }
        public string BusType { get; set; }
    }
}
