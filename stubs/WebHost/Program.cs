// Stand-in for IIS (not to be had here; Mono's xsp4 crashes at start). It serves the site folder
// through the ASP.NET runtime (ApplicationHost, with a worker request behind an HttpListener) and
// CCService through a WebServiceHost at /CCService.svc/, both on 127.0.0.1 at the port given:
//     mono WebHost.exe <site folder> <port>
// It does the host's part and no more.
using System;
using System.IO;
using System.Net;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace WebHost
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string site = Path.GetFullPath(args[0]);
            string root = "http://127.0.0.1:" + int.Parse(args[1]) + "/";
            // ApplicationHost loads the host's type in the site's domain from the site's bin folder.
            File.Copy(typeof(Program).Assembly.Location, Path.Combine(site, "bin", "WebHost.exe"), true);
            var host = (SiteHost)ApplicationHost.CreateApplicationHost(typeof(SiteHost), "/", site);
            host.Serve(root);
            Console.WriteLine("Serving " + site + " at " + root);
            Thread.Sleep(Timeout.Infinite);
        }
    }

    /// <summary>
    /// Lives in the site's application domain, reading its Web.config: it opens CCService and hands
    /// each other request to the ASP.NET runtime. Both share the port, so both live here.
    /// </summary>
    public class SiteHost : MarshalByRefObject
    {
        HttpListener listener = new HttpListener();
        WebServiceHost service;

        public override object InitializeLifetimeService() { return null; }

        public void Serve(string prefix)
        {
            service = new WebServiceHost(typeof(CC.CCService), new Uri(prefix + "CCService.svc/"));
            // Exact: the service listens on 127.0.0.1 alone, beside the site's listener.
            service.AddServiceEndpoint(typeof(CC.ICCService), new WebHttpBinding { HostNameComparisonMode = HostNameComparisonMode.Exact }, "");
            service.Open();
            listener.Prefixes.Add(prefix);
            listener.Start();
            new Thread(() =>
            {
                while (true)
                {
                    var context = listener.GetContext();
                    ThreadPool.QueueUserWorkItem(_ => HttpRuntime.ProcessRequest(new ListenerWorkerRequest(context)));
                }
            }) { IsBackground = true }.Start();
        }
    }

    /// <summary>
    /// One request of the HttpListener, as the ASP.NET runtime reads and answers it.
    /// </summary>
    class ListenerWorkerRequest : SimpleWorkerRequest
    {
        readonly HttpListenerContext context;
        readonly MemoryStream body = new MemoryStream();

        public ListenerWorkerRequest(HttpListenerContext context)
            : base(context.Request.Url.AbsolutePath.TrimStart('/'), context.Request.Url.Query.TrimStart('?'), TextWriter.Null)
        {
            this.context = context;
        }

        public override string GetHttpVerbName() { return context.Request.HttpMethod; }
        public override string GetUriPath() { return context.Request.Url.AbsolutePath; }
        public override string GetRawUrl() { return context.Request.RawUrl; }
        public override string GetKnownRequestHeader(int index) { return context.Request.Headers[GetKnownRequestHeaderName(index)]; }
        public override string GetUnknownRequestHeader(string name) { return context.Request.Headers[name]; }
        public override void SendStatus(int statusCode, string statusDescription) { context.Response.StatusCode = statusCode; }

        public override void SendKnownResponseHeader(int index, string value)
        {
            if (index == HeaderContentType) context.Response.ContentType = value;
            else if (index != HeaderContentLength && index != HeaderTransferEncoding) context.Response.Headers[GetKnownResponseHeaderName(index)] = value;
        }

        public override void SendUnknownResponseHeader(string name, string value) { context.Response.AppendHeader(name, value); }
        public override void SendResponseFromMemory(byte[] data, int length) { body.Write(data, 0, length); }
        public override void FlushResponse(bool finalFlush) { }

        public override void EndOfRequest()
        {
            context.Response.ContentLength64 = body.Length;
            body.WriteTo(context.Response.OutputStream);
            context.Response.Close();
        }
    }
}
