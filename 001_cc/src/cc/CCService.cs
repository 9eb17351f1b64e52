/*
 * Serves bus-route lookups as JSON over HTTP GET via WCF web routes, with database queries sharing
 * one BusDatabaseEntities context per service instance. Data moves from a service name plus
 * departure city to a Service Id, then to Fare rows for that service and arrival city, then to
 * Schedule rows linked by fare Id. Cities from GetFromCities fit GetServices, and arrivals from
 * GetToCities fit GetBusSchedual. Lookups end in First, so a missing match throws instead of
 * returning an empty result.
 */
using CC.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Web;

namespace CC
{
    /// <summary>
    /// Each path segment in a UriTemplate binds to the parameter of the same name, and results are
    /// serialized as JSON.
    /// </summary>
    [ServiceContract]
    public interface ICCService
    {
        [OperationContract]
        [WebGet(UriTemplate = "/GetBusSchedual/jason/{Departure}/{Service}/{Arival}/{Day}",
               ResponseFormat = WebMessageFormat.Json)]
        List<BServiceData> GetBusSchedual(string Departure, string Service, string Arival, string Day);

        [OperationContract]
        [WebGet(UriTemplate = "/GetFromCities/json/{ali}",
               ResponseFormat = WebMessageFormat.Json)]
        List<string> GetFromCities(string ali);

        [OperationContract]
        [WebGet(UriTemplate = "/GetBookingInfo/json/{City}/{Service}",
               ResponseFormat = WebMessageFormat.Json)]
        BookingInfo GetBookingInfo(string City, string Service);

        [OperationContract]
        [WebGet(UriTemplate = "/GetServices/json/{ali}",
               ResponseFormat = WebMessageFormat.Json)]
        List<string> GetServices(string ali);

        [OperationContract]
        [WebGet(UriTemplate = "/GetToCities/json/{city}/{service}",
               ResponseFormat = WebMessageFormat.Json)]
        List<string> GetToCities(string city, string service);

        [OperationContract]
        [WebGet(UriTemplate = "/CarPool/json/{ali}",
               ResponseFormat = WebMessageFormat.Json)]
        List<string> GetAllCarsJson(string ali);
    }
    public class BookingInfo
    {
            public string BookingNo { get; set; }
            public string OtherNo { get; set; }
            public string Address { get; set; }

    }

    public class CCService : ICCService
    {

        /// <summary>
        /// Every query below goes through this one context.
        /// </summary>
        BusDatabaseEntities db = new BusDatabaseEntities();

        public List<BServiceData> GetBusSchedual(string Departure, string Service, string Arival, string Day)
        {
            List<BServiceData> s = new List<BServiceData>();
            BServiceData d = new BServiceData();
            // Resolves the service Id from name plus departure city; First throws
            // InvalidOperationException when no row matches, and takes whichever row comes first
            // among duplicates.
            var sid = db.Services.Where(x => x.Name == Service && x.City == Departure).Select(x => x.Id).First();
            // This fare Id is the key that Schedule.Fare_ID points to.
            var fid = db.Fares.Where(x => x.ServiceID == sid && x.Arrival == Arival).Select(x => x.Id).First();
           

            d.DepartureCity = Departure;
            // Departure and arrival times come from two separate queries on the same fare Id, each
            // taking the first schedule row.
            d.DepartureTime = db.Schedules.Where(x => x.Fare_ID == fid).Select(x => x.Departure_Time).First();
            d.ArrivalCity = Arival;
            d.ArrivalTime = db.Schedules.Where(x => x.Fare_ID == fid).Select(x => x.Arrival_Time).First();
            // A service with no fare to Arival makes First throw.
            d.Fare = db.Fares.Where(x => x.ServiceID == sid && x.Arrival == Arival).Select(x => x.Fareof).First();
            d.BusType = db.Fares.Where(x => x.ServiceID == sid && x.Arrival == Arival).Select(x => x.Type).First();
            s.Add(d);
            return s;
        }

        public List<string> GetFromCities(string ali)
        {

            // Distinct cities across all services; the loop runs the query now and copies the
            // results into a list.
            var f = db.Services.Select(x => x.City).Distinct();
            List<string> s = new List<string>();
            foreach (var a in f)
            {
                s.Add(a);
            }

            return s;
        }

        public BookingInfo GetBookingInfo(string city, string service)
        {
            BookingInfo b = new BookingInfo();
            var sid = db.Services.Where(x => x.Name == service && x.City == city).Select(x => x.Id).First();
            // Both phone numbers come from the first booking for the service, so a service without
            // a booking row throws here.
            b.BookingNo = db.Bookings.Where(x => x.Service_ID == sid).Select(x => x.CellNo).First();
            b.Address = db.Services.Where(x => x.Id == sid).Select(x => x.Address).First();
            b.OtherNo = db.Bookings.Where(x => x.Service_ID == sid).Select(x => x.LandLine).First();
            return b;
        }

        public List<string> GetServices(string ali)
        {

            // An unknown city gives an empty list rather than an error, since ToList does not
            // require a match.
            var s = db.Services.Where(x => x.City == ali).Select(x => x.Name).ToList();

            return s;

        }

        public List<string> GetToCities(string city, string service)
        {

            List<string> s;
            var  sid = db.Services.Where(x => x.Name == service && x.City == city).Select(x => x.Id).First();
            // Arrival cities of every fare for the service, with duplicates kept.
            s = db.Fares.Where(x =>x.ServiceID == sid).Select(x => x.Arrival).ToList();
            return s;
        }
        public List<string> GetAllCarsJson(string ali)
        {
            // Fixed names, with no database access.
            List<string> s = new List<string>();
            s.Add("Daewoo");
            s.Add("New Khan");
            s.Add("Niazi");
            s.Add("Rehber");
            s.Add("Rozgar");
            return s;
        }
    }
}
