// www.editorvendor.example and editorvendor.example: the image editor's vendor (licence, trial and
// update services, 002_paintWindow's ExternalUrls), and www.google.com, which the editor asks
// whether it is online. A licence server's stand-in always refuses: every day count is 0 and every
// key is refused with code 300, whose response_text ActivationForm.ValidateKey shows. The update
// service names the version given when the stand-in starts and serves a stand-in installer (plain
// text) to download.
sealed class Vendor(string version)
{
    const string Service = "/image_editor_service/";

    public HttpResponse Handle(HttpRequest request)
    {
        var key = System.Web.HttpUtility.ParseQueryString(request.Target.Split('?', 2).ElementAtOrDefault(1) ?? "")["key"];
        return request.Path switch
        {
            "/" => HttpResponse.Text(200, request.Method == "HEAD" ? "" : "online"),
            Service + "30day.php" or Service + "365datediff.php" => Xml("<days_left>0</days_left>"),
            Service + "verify.php" => Xml("<response_code>300</response_code><response_text>The key " +
                System.Net.WebUtility.HtmlEncode(key) + " is not registered.</response_text><daysremaining>0</daysremaining>"),
            Service + "update.php" => Xml("<version>editor-" + version + "</version>"),
            _ when request.Path.StartsWith(Service + "usa/") && request.Path.EndsWith(".exe") =>
                HttpResponse.Text(200, "Stand-in installer " + request.Path[(request.Path.LastIndexOf('/') + 1)..] +
                    " for version " + version + "\n", "application/octet-stream"),
            _ => HttpResponse.Text(404, "no such page"),
        };
    }

    static HttpResponse Xml(string elements) => HttpResponse.Text(200, "<response>" + elements + "</response>", "text/xml");
}
