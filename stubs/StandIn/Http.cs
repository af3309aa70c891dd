// The little HTTP/1.1 that the stand-in needs: one request with a Content-Length body (answering
// "Expect: 100-continue"), and one answer that closes the connection.
using System.Text;

sealed class HttpRequest
{
    public string Method = "", Target = "", Host = "", Path = "";
    public Dictionary<string, string> Headers = new(StringComparer.OrdinalIgnoreCase);
    public byte[] Body = [];

    public static async Task<HttpRequest?> ReadAsync(Stream stream)
    {
        var head = new List<byte>();
        var one = new byte[1];
        while (head.Count < 4 || head[^4] != '\r' || head[^3] != '\n' || head[^2] != '\r' || head[^1] != '\n')
        {
            if (await stream.ReadAsync(one) == 0) return null;
            head.Add(one[0]);
        }
        var lines = Encoding.Latin1.GetString(head.ToArray()).Split("\r\n");
        var first = lines[0].Split(' ');
        var request = new HttpRequest { Method = first[0], Target = first[1] };
        foreach (var line in lines.Skip(1).Where(l => l.Contains(':')))
            request.Headers[line[..line.IndexOf(':')].Trim()] = line[(line.IndexOf(':') + 1)..].Trim();
        // Absolute-URI form names the host; origin form, inside a tunnel, names it in Host.
        if (Uri.TryCreate(request.Target, UriKind.Absolute, out var uri) && uri.Scheme.StartsWith("http"))
            (request.Host, request.Path) = (uri.Host, uri.AbsolutePath);
        else
            (request.Host, request.Path) = (request.Headers.GetValueOrDefault("Host", "").Split(':')[0], request.Target.Split('?')[0]);
        if (request.Headers.TryGetValue("Expect", out var expect) && expect.Equals("100-continue", StringComparison.OrdinalIgnoreCase))
            await HttpResponse.Write(stream, "HTTP/1.1 100 Continue\r\n\r\n");
        // A chunked request body is not decoded here: with no Content-Length the body is empty and
        // the chunks stay unread on the stream, whereas an HTTP/1.1 server must accept chunked
        // request bodies.
        request.Body = new byte[int.Parse(request.Headers.GetValueOrDefault("Content-Length", "0"))];
        await stream.ReadExactlyAsync(request.Body);
        return request;
    }
}

sealed record HttpResponse(int Status, string ContentType, byte[] Body)
{
    public static HttpResponse Text(int status, string text, string type = "text/plain") =>
        new(status, type + "; charset=utf-8", Encoding.UTF8.GetBytes(text));

    public async Task WriteAsync(Stream stream)
    {
        await Write(stream, $"HTTP/1.1 {Status} {(Status == 200 ? "OK" : "Error")}\r\nContent-Type: {ContentType}\r\n" +
                            $"Content-Length: {Body.Length}\r\nConnection: close\r\n\r\n");
        await stream.WriteAsync(Body);
    }

    public static Task Write(Stream stream, string text) => stream.WriteAsync(Encoding.ASCII.GetBytes(text)).AsTask();
}
