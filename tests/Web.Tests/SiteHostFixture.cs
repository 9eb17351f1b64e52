/*
 * Launches WebHost.exe under mono on a free loopback port, serving the site folder found by
 * walking up to the folder that holds cc.slnx, and points the shared HttpClient at it. Get and
 * Text block on the async calls, Text also asserting a 200 status, and Dispose kills the process.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Threading;

/// <summary>
/// Starts the host as the README does (mono WebHost.exe &lt;site folder&gt; &lt;port&gt;) on a free
/// port, and stops it after the tests.
/// </summary>
public class SiteHostFixture : IDisposable
{
    readonly Process host;
    public readonly HttpClient Client = new HttpClient();

    public SiteHostFixture()
    {
        string root = AppDomain.CurrentDomain.BaseDirectory;
        while (!File.Exists(Path.Combine(root, "cc.slnx"))) root = Path.GetDirectoryName(root);
        // Port 0 lets the OS pick a free port, and the probe is stopped so the host can bind that
        // port.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        host = Process.Start(new ProcessStartInfo("mono", string.Format("\"{0}\" \"{1}\" {2}",
            Path.Combine(root, "stubs/WebHost/bin/Debug/net48/WebHost.exe"), Path.Combine(root, "001_cc/src/cc"), port))
        { UseShellExecute = false, RedirectStandardOutput = true });
        // Reading the host's first output line is the ready signal, so no request is sent before
        // the host has started.
        host.StandardOutput.ReadLine();
        Client.BaseAddress = new Uri("http://127.0.0.1:" + port + "/");
    }

    public HttpResponseMessage Get(string path)
    {
        return Client.GetAsync(path).Result;
    }

    public string Text(string path)
    {
        var answer = Get(path);
        Xunit.Assert.Equal(HttpStatusCode.OK, answer.StatusCode);
        return answer.Content.ReadAsStringAsync().Result;
    }

    public void Dispose()
    {
        host.Kill();
    }
}
