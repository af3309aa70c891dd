// StandIn: stands in, on this machine, for the web services that the project's programs call but
// cannot reach from here. It is the HTTP proxy that http_proxy and https_proxy name, so a program
// under test keeps its own URLs: plain http arrives in absolute-URI form ("POST http://host/path"),
// https as "CONNECT host:443", after which the stand-in speaks TLS with the certificate that
// stubs/standin.sh makes (and trusts for Mono) for every host served here. The hosts, one handler
// each, are in the switch in Handler:
//   api.facebook.com  Facebook's old REST server, POST /restserver.php, used by 001_FacebookClient
//                     (FacebookRest.cs, over the social graph in stubs/facebook-graph.json)
//   www.editorvendor.example, editorvendor.example, www.google.com
//                     the image editor's vendor and its online check (Vendor.cs), used by
//                     002_paintWindow; the update service names <editor-version>
//   standin.invalid   the stand-in itself: GET /requests gives the number of REST requests so far,
//                     so that tests can see that a call sent nothing
// A new host needs its case there and its name in the certificate that stubs/standin.sh makes.
// Usage: dotnet StandIn.dll <graph.json> <cert.pem> <key.pem> <port-file> <editor-version>
// It listens on 127.0.0.1 at a free port, writes that port to <port-file> and runs until killed.
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;

static class Program
{
    static FacebookRest facebook = null!;
    static Vendor vendor = null!;
    static X509Certificate2 certificate = null!;

    static async Task Main(string[] args)
    {
        facebook = new FacebookRest(args[0]);
        vendor = new Vendor(args[4]);
        certificate = X509Certificate2.CreateFromPemFile(args[1], args[2]);
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        File.WriteAllText(args[3], ((IPEndPoint)listener.LocalEndpoint).Port.ToString());
        while (true)
        {
            var client = await listener.AcceptTcpClientAsync();
            _ = Task.Run(() => Connection(client));
        }
    }

    // One connection: either a plain http request for some host, or a CONNECT tunnel with one
    // https request inside. Every answer closes the connection.
    static async Task Connection(TcpClient client)
    {
        using var _ = client;
        try
        {
            Stream stream = client.GetStream();
            var request = await HttpRequest.ReadAsync(stream);
            if (request == null) return;
            if (request.Method == "CONNECT")
            {
                var host = request.Target.Split(':')[0];
                if (Handler(host) == null)
                {
                    await HttpResponse.Write(stream, "HTTP/1.1 502 Not served here\r\nContent-Length: 0\r\n\r\n");
                    return;
                }
                await HttpResponse.Write(stream, "HTTP/1.1 200 Connection established\r\n\r\n");
                var tls = new SslStream(stream);
                await tls.AuthenticateAsServerAsync(certificate);
                stream = tls;
                request = await HttpRequest.ReadAsync(tls);
                if (request == null) return;
                request.Host = request.Host == "" ? host : request.Host;
            }
            var handler = Handler(request.Host) ?? (r => HttpResponse.Text(502, "the stand-in does not serve " + r.Host));
            await handler(request).WriteAsync(stream);
            await stream.FlushAsync();
        }
        catch (Exception e)
        {
            Console.Error.WriteLine("stand-in: " + e.Message);
        }
    }

    static Func<HttpRequest, HttpResponse>? Handler(string host) => host switch
    {
        "api.facebook.com" => facebook.Handle,
        "www.editorvendor.example" or "editorvendor.example" or "www.google.com" => vendor.Handle,
        "standin.invalid" => request => request.Path == "/requests"
            ? HttpResponse.Text(200, facebook.Requests.ToString())
            : HttpResponse.Text(404, "no such page"),
        _ => null,
    };
}
