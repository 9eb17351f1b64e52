/*
 * Sends HTTP requests through one SiteHostFixture, which xUnit creates once for every test in this
 * class and disposes after them. The tests check exact bodies against the shipped data. They cover
 * the index view, the Web API route's 404 for an unknown controller, and the service's JSON
 * endpoints, whose path segments after the format carry the arguments.
 */
using System.Net;
using Xunit;

/// <summary>
/// The site and the bus service over HTTP, against the shipped bus data (001_cc/src/cc/data).
/// </summary>
public class SiteTests : IClassFixture<SiteHostFixture>
{
    readonly SiteHostFixture site;

    public SiteTests(SiteHostFixture site)
    {
        this.site = site;
    }

    [Fact]
    public void HomePageRendersTheIndexView()
    {
        string page = site.Text("");
        Assert.Contains("<h1>CC</h1>", page);
        Assert.Contains("<title>CC</title>", page);
    }

    [Fact]
    public void WebApiRouteAnswersNotFoundForAnUnknownController()
    {
        var answer = site.Get("api/anything");
        Assert.Equal(HttpStatusCode.NotFound, answer.StatusCode);
        Assert.Contains("controller named 'anything'", answer.Content.ReadAsStringAsync().Result);
    }

    [Fact]
    public void CarPoolAnswersItsFiveNames()
    {
        // Exact string equality pins both the order of the names and the JSON spelling, so any
        // reordering in the data or serializer fails this test.
        Assert.Equal("[\"Daewoo\",\"New Khan\",\"Niazi\",\"Rehber\",\"Rozgar\"]", site.Text("CCService.svc/CarPool/json/x"));
    }

    [Fact]
    public void GetFromCitiesListsEachCityOnce()
    {
        // Equality with a two-element array means a repeated city in the answer fails the test,
        // not just a missing one.
        Assert.Equal("[\"Lahore\",\"Islamabad\"]", site.Text("CCService.svc/GetFromCities/json/x"));
    }

    [Fact]
    public void GetServicesListsTheServicesOfACity()
    {
        Assert.Equal("[\"Daewoo\",\"Niazi\"]", site.Text("CCService.svc/GetServices/json/Lahore"));
    }

    [Fact]
    public void GetToCitiesListsTheDestinationsOfAService()
    {
        Assert.Equal("[\"Lahore\",\"Peshawar\"]", site.Text("CCService.svc/GetToCities/json/Islamabad/Daewoo"));
    }

    [Fact]
    public void GetBusSchedualAnswersTheFareToTheArrivalCity()
    {
        string schedule = site.Text("CCService.svc/GetBusSchedual/jason/Islamabad/Daewoo/Peshawar/Sunday");
        // A single entry is expected for this route and day, and Fare is serialized as a JSON
        // string, not a number.
        Assert.Equal("[{\"ArrivalCity\":\"Peshawar\",\"ArrivalTime\":\"15:30\",\"BusType\":\"Business\",\"DepartureCity\":\"Islamabad\",\"DepartureTime\":\"13:00\",\"Fare\":\"1100\"}]", schedule);
    }

    [Fact]
    public void GetBookingInfoAnswersTheServicesNumbersAndAddress()
    {
        string booking = site.Text("CCService.svc/GetBookingInfo/json/Islamabad/Rehber");
        Assert.Equal("{\"Address\":\"Pir Wadhai, Islamabad\",\"BookingNo\":\"0300-4440004\",\"OtherNo\":\"051-4440004\"}", booking);
    }

    [Fact]
    public void AServiceThatDoesNotExistIsAnInternalFault()
    {
        // An unknown service name is expected to surface as a 500 whose body names
        // InternalServiceFault, rather than as an empty list or a 404.
        var answer = site.Get("CCService.svc/GetToCities/json/Lahore/Nobody");
        Assert.Equal(HttpStatusCode.InternalServerError, answer.StatusCode);
        Assert.Contains("InternalServiceFault", answer.Content.ReadAsStringAsync().Result);
    }
}
