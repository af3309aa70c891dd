// api.facebook.com: Facebook's old REST server (POST /restserver.php) for 001_FacebookClient.
// Each answer is computed from the request and the social graph loaded from
// stubs/facebook-graph.json; the methods that write change that graph (in memory only). It checks
// what the real service checked: the app's api_key (101); sig, the MD5 of the sorted key=value
// pairs plus the app's secret, or the session's secret once there is a session (104); the
// session_key of every method but auth.* (102); call_id growing within a session (103); the
// required parameters (100). Sign-in is plain: auth.getSession turns a token from auth.createToken
// into a session for the graph's "login_uid", an infinite one for a code of its "session_codes".
// Answers are the XML the library reads, with empty elements written <x></x>: the library's
// GetXMLData finds nothing of a name written <x/> anywhere.
using System.Globalization;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;

sealed class ApiError(int code, string message) : Exception(message)
{
    public int Code = code;
}

sealed class FacebookRest
{
    sealed class Session { public string Uid = "", Secret = ""; public long Expires, LastCallId; }

    sealed class Call
    {
        public List<KeyValuePair<string, string>> Args = [];
        public Dictionary<string, string> P = [];
        public byte[]? File;
        public string Uid = "";
        public string? Opt(string key) => P.TryGetValue(key, out var v) && v != "" ? v : null;
        public string Need(string key) => Opt(key) ?? throw new ApiError(100, "Invalid parameter: " + key);
        public List<string> List(string key) =>
            (Opt(key) ?? "").Split(',', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries).ToList();
    }

    record Method(bool NeedsSession, bool List, Func<Call, string> Run);

    static readonly string[] RsvpLists = ["attending", "unsure", "declined", "not_replied"];
    static readonly string[] EventFields = ("eid name tagline nid pic pic_small pic_large host description event_type " +
        "event_subtype start_time end_time creator update_time location venue").Split(' ');
    static readonly string[] GroupFields = ("gid name nid description group_type group_subtype recent_news pic " +
        "pic_small pic_large creator update_time office website venue").Split(' ');
    static readonly string[] PhotoFields = "pid aid owner src src_big src_small link caption created".Split(' ');
    static readonly string[] ProfileFields = ("uid about_me activities affiliations birthday books current_location " +
        "education_history first_name hometown_location hs_info interests is_app_user last_name meeting_for " +
        "meeting_sex movies music pic pic_small pic_big political profile_update_time relationship_status quotes " +
        "religion sex significant_other_id tv work_history status notes_count wall_count").Split(' ');
    // The element name of one item of each list in a profile.
    static readonly Dictionary<string, string> ItemNames = new()
    {
        ["affiliations"] = "affiliation", ["meeting_sex"] = "sex", ["meeting_for"] = "seeking",
        ["education_history"] = "education_info", ["concentrations"] = "concentration", ["work_history"] = "work_info",
    };
    // The one FQL shape the library builds (photosGet with album ids and a tagged subject).
    static readonly Regex PhotoQuery = new(@"^\s*SELECT\s+(?<fields>\w+(\s*,\s*\w+)*)\s+FROM\s+photo\s+WHERE\s+\((?<aids>[^()]*)\)" +
        @"\s*(OR\s+pid\s+IN\s*\(\s*SELECT\s+pid\s+FROM\s+photo_tag\s+WHERE\s+subject\s*=\s*(?<subject>\w+)\s*\))?\s*$", RegexOptions.IgnoreCase);

    readonly JsonObject g;
    readonly object gate = new();
    readonly Dictionary<string, bool> tokens = [];   // auth token -> already turned into a session
    readonly Dictionary<string, Session> sessions = [];
    readonly Dictionary<string, Method> methods;
    int requests;

    public FacebookRest(string graphFile)
    {
        g = JsonNode.Parse(System.IO.File.ReadAllText(graphFile))!.AsObject();
        methods = new()
        {
            ["auth.createToken"] = new(false, false, c => { var t = NewKey(); tokens[t] = false; return t; }),
            ["auth.getSession"] = new(false, false, GetSession),
            ["fbml.refreshImgSrc"] = new(true, false, c => Refresh(c, "refreshed_images")),
            ["fbml.refreshRefUrl"] = new(true, false, c => Refresh(c, "refreshed_refs")),
            ["fbml.setRefHandle"] = new(true, false, c => { Obj(g, "ref_handles")[c.Need("handle")] = c.Need("fbml"); return "1"; }),
            ["feed.publishStoryToUser"] = new(true, false, c => Publish(c, "story", Title(c), c.Opt("body") ?? "")),
            ["feed.publishActionOfUser"] = new(true, false, c => Publish(c, "action", Title(c), c.Opt("body") ?? "")),
            ["feed.publishTemplatizedAction"] = new(true, false, PublishTemplatized),
            ["fql.query"] = new(true, true, Fql),
            ["events.get"] = new(true, true, EventsGet),
            ["events.getMembers"] = new(true, false, c => Members(Find("events", "eid", c.Need("eid")), RsvpLists)),
            ["friends.get"] = new(true, true, c => Uids(FriendsOf(c.Uid))),
            ["friends.getAppUsers"] = new(true, true, c => Uids(FriendsOf(c.Uid).Where(AppUser))),
            ["friends.areFriends"] = new(true, true, AreFriends),
            ["profile.setFBML"] = new(true, false, SetFbml),
            ["profile.getFBML"] = new(true, false, c => Esc(S(g["profile_fbml"]?[User(c.Opt("uid") ?? c.Uid)]?["profile"]))),
            ["groups.get"] = new(true, true, GroupsGet),
            ["group.getMembers"] = new(true, false, c => Members(Find("groups", "gid", c.Need("gid")), "members", "admins", "officers", "not_replied")),
            ["notifications.get"] = new(true, false, NotificationsGet),
            ["notifications.send"] = new(true, false, NotificationsSend),
            ["notifications.sendEmail"] = new(true, false, SendEmail),
            ["photos.getAlbums"] = new(true, true, c => string.Concat(Items("albums").Where(a => S(a["owner"]) == c.Need("uid")).Select(a => "<album>" + Album(a) + "</album>"))),
            ["photos.createAlbum"] = new(true, false, CreateAlbum),
            ["photos.get"] = new(true, true, PhotosGet),
            ["photos.getTags"] = new(true, true, GetTags),
            ["photos.addTag"] = new(true, false, AddTag),
            ["photos.upload"] = new(true, false, Upload),
            ["update.decodeIDs"] = new(true, true, DecodeIds),
            ["users.getInfo"] = new(true, true, GetInfo),
            ["users.getLoggedInUser"] = new(true, false, c => c.Uid),
            ["users.hasAppPermission"] = new(true, false, HasAppPermission),
            ["users.isAppAdded"] = new(true, false, c => AppUser(c.Uid) ? "1" : "0"),
            ["users.setStatus"] = new(true, false, SetStatus),
        };
    }

    public int Requests { get { lock (gate) return requests; } }

    public HttpResponse Handle(HttpRequest request)
    {
        if (request.Method != "POST" || request.Path != "/restserver.php")
            return HttpResponse.Text(404, "only POST /restserver.php is served here");
        lock (gate)
        {
            requests++;
            var call = Parse(request);
            string xml;
            try
            {
                xml = Reply(call);
            }
            catch (ApiError e)
            {
                xml = Root("error_response", false, E("error_code", e.Code) + E("error_msg", e.Message) +
                    "<request_args list=\"true\">" +
                    string.Concat(call.Args.Select(a => "<arg>" + E("key", a.Key) + E("value", a.Value) + "</arg>")) +
                    "</request_args>");
            }
            return HttpResponse.Text(200, xml, "text/xml");
        }
    }

    // The parameters, as callRemoteMethod posts them (url-encoded UTF-8 key=value pairs joined by
    // "&"), or multipart as photosUpload posts them (text parts in UTF-8).
    static Call Parse(HttpRequest request)
    {
        var call = new Call();
        var type = request.Headers.GetValueOrDefault("Content-Type", "");
        if (type.StartsWith("multipart/form-data"))
        {
            var boundary = "--" + type[(type.IndexOf("boundary=") + 9)..].Trim('"');
            foreach (var part in Encoding.Latin1.GetString(request.Body).Split(boundary))
            {
                var split = part.IndexOf("\r\n\r\n");
                if (split < 0) continue;
                var head = part[..split];
                var value = part[(split + 4)..];
                if (value.EndsWith("\r\n")) value = value[..^2];
                if (head.Contains("filename=", StringComparison.OrdinalIgnoreCase))
                    call.File = Encoding.Latin1.GetBytes(value);
                else
                    call.Args.Add(new(Regex.Match(head, "(?<!file)name=\"([^\"]*)\"").Groups[1].Value, Encoding.UTF8.GetString(Encoding.Latin1.GetBytes(value))));
            }
        }
        else
        {
            foreach (var pair in Encoding.UTF8.GetString(request.Body).Split('&', StringSplitOptions.RemoveEmptyEntries))
            {
                var i = pair.IndexOf('=');
                call.Args.Add(i < 0 ? new(WebUtility.UrlDecode(pair), "") : new(WebUtility.UrlDecode(pair[..i]), WebUtility.UrlDecode(pair[(i + 1)..])));
            }
        }
        foreach (var a in call.Args) call.P[a.Key] = a.Value;
        return call;
    }

    string Reply(Call c)
    {
        var name = c.P.GetValueOrDefault("method", "");
        if (name.StartsWith("facebook.")) name = name[9..];
        if (!methods.TryGetValue(name, out var method)) throw new ApiError(3, "Unknown method");
        if (c.P.GetValueOrDefault("api_key") != S(g["app"]!["api_key"])) throw new ApiError(101, "Invalid API key");
        Session? session = null;
        if (c.Opt("session_key") is string key && (!sessions.TryGetValue(key, out session) || session.Expires < Now))
            throw new ApiError(102, "Session key invalid or no longer valid");
        if (c.P.GetValueOrDefault("sig") != Signature(c.Args, session?.Secret ?? S(g["app"]!["secret"])))
            throw new ApiError(104, "Incorrect signature");
        if (method.NeedsSession && session == null) throw new ApiError(102, "Session key invalid or no longer valid");
        if (session != null)
        {
            if (!long.TryParse(c.P.GetValueOrDefault("call_id"), out var callId) || callId <= session.LastCallId)
                throw new ApiError(103, "Invalid call_id");
            session.LastCallId = callId;
            c.Uid = session.Uid;
        }
        return Root(name.Replace('.', '_') + "_response", method.List, method.Run(c));
    }

    // The library sorts the keys with Array.Sort's culture comparer, not in byte order: "Subject",
    // which notifications.sendEmail sends, comes after "subj_id", not first.
    static string Signature(List<KeyValuePair<string, string>> args, string secret)
    {
        var text = string.Concat(args.Where(a => a.Key != "sig").OrderBy(a => a.Key, StringComparer.InvariantCulture)
                                     .Select(a => a.Key + "=" + a.Value)) + secret;
        return Convert.ToHexStringLower(MD5.HashData(Encoding.UTF8.GetBytes(text)));
    }

    // A code that code_gen.php showed (the graph's "session_codes") takes a token's place and gives
    // an infinite session, whose expires is 0.
    string GetSession(Call c)
    {
        var token = c.Need("auth_token");
        var infinite = Ids(g["session_codes"]).Contains(token);
        if (!infinite && (!tokens.TryGetValue(token, out var used) || used)) throw new ApiError(100, "Invalid parameter: auth_token");
        tokens[token] = true;
        var session = new Session { Uid = S(g["login_uid"]), Secret = NewKey(), Expires = infinite ? long.MaxValue : Now + 24 * 3600 };
        var key = NewKey() + "-" + session.Uid;
        sessions[key] = session;
        return E("session_key", key) + E("uid", session.Uid) + E("expires", infinite ? 0 : session.Expires) + E("secret", session.Secret);
    }

    string Refresh(Call c, string cache)
    {
        var url = c.Need("url");
        if (!Uri.TryCreate(url, UriKind.Absolute, out var uri) || !uri.Scheme.StartsWith("http"))
            throw new ApiError(100, "Invalid parameter: url");
        Obj(g, cache)[url] = Now;
        return "1";
    }

    static string Title(Call c)
    {
        var title = c.Need("title");
        if (Regex.Replace(title, "<[^>]*>", "").Length > 60) throw new ApiError(100, "Invalid parameter: title is over 60 characters");
        return title;
    }

    string Publish(Call c, string kind, string title, string body)
    {
        var images = new JsonArray();
        for (var i = 1; i <= 4; i++)
            if (c.Opt($"image_{i}") is string src) images.Add(new JsonObject { ["src"] = src, ["link"] = c.Opt($"image_{i}_link") ?? "" });
        Arr(g, "feed").Add(new JsonObject { ["uid"] = c.Uid, ["kind"] = kind, ["title"] = title, ["body"] = body, ["images"] = images, ["time"] = Now });
        return "1";
    }

    string PublishTemplatized(Call c)
    {
        var actor = c.Need("actor_id");
        var title = c.Need("title_template");
        var body = c.Opt("body_template") ?? "";
        var targets = c.List("target_ids");
        if (actor != c.Uid) throw new ApiError(200, "Permissions error: actor_id must be the session's user");
        if (!title.Contains("{actor}")) throw new ApiError(100, "Invalid parameter: title_template must hold {actor}");
        if ((title + body).Contains("{target}") && targets.Count == 0) throw new ApiError(100, "Invalid parameter: {target} needs target_ids");
        if (targets.Any(t => !Friends(actor, t))) throw new ApiError(100, "Invalid parameter: target_ids must be the actor's friends");
        string Fill(string text) => text.Replace("{actor}", Name(actor)).Replace("{target}", string.Join(", ", targets.Select(Name)));
        return Publish(c, "templatized", Fill(title), (Fill(body) + " " + (c.Opt("body_general") ?? "")).Trim());
    }

    string Fql(Call c)
    {
        // Only this one photo-table query shape is parsed, and any other FQL gets error 601. The
        // real fql.query also answered queries on other tables, such as user and friend.
        var match = PhotoQuery.Match(c.Need("query"));
        if (!match.Success) throw new ApiError(601, "Parser error: the stand-in reads only photo queries by aid and photo_tag subject");
        var fields = Regex.Split(match.Groups["fields"].Value, @"\s*,\s*");
        if (fields.FirstOrDefault(f => !PhotoFields.Contains(f)) is string unknown) throw new ApiError(602, unknown + " is not a member of the photo table.");
        var aids = new List<string>();
        foreach (var term in Regex.Split(match.Groups["aids"].Value.Trim(), @"\s+or\s+", RegexOptions.IgnoreCase).Where(t => t != ""))
        {
            var aid = Regex.Match(term, @"^aid\s*=\s*(\w+)$");
            if (!aid.Success) throw new ApiError(601, "Parser error: unexpected '" + term + "'");
            aids.Add(aid.Groups[1].Value);
        }
        var subject = match.Groups["subject"].Success ? match.Groups["subject"].Value : null;
        return string.Concat(Items("photos").Where(p => aids.Contains(S(p["aid"])) || (subject != null && Tagged(p, subject)))
                                            .Select(p => "<photo>" + Photo(p, fields) + "</photo>"));
    }

    // uid, or else eids, or else the session's user; rsvp_status is that user's reply; start_date
    // and end_date (seconds, 0 or missing for none) bound the start time.
    string EventsGet(Call c)
    {
        var eids = c.List("eids");
        var uid = c.Opt("uid") ?? (eids.Count == 0 ? c.Uid : null);
        var status = c.Opt("rsvp_status");
        if (status != null && !RsvpLists.Contains(status)) throw new ApiError(100, "Invalid parameter: rsvp_status");
        double start = Seconds(c.Opt("start_date")), end = Seconds(c.Opt("end_date"));
        return string.Concat(Items("events").Where(e =>
                (uid == null || Rsvp(e, uid) != null) && (eids.Count == 0 || eids.Contains(S(e["eid"]))) &&
                (status == null || Rsvp(e, uid ?? c.Uid) == status) &&
                (start == 0 || Seconds(S(e["start_time"])) >= start) && (end == 0 || Seconds(S(e["start_time"])) <= end))
            .Select(e => Fields("event", e, EventFields)));
    }

    string AreFriends(Call c)
    {
        var first = c.List("uids1");
        var second = c.List("uids2");
        if (first.Count == 0 || first.Count != second.Count) throw new ApiError(100, "Invalid parameter: uids1 and uids2");
        return string.Concat(first.Zip(second, (a, b) =>
            "<friend_info>" + E("uid1", a) + E("uid2", b) + E("are_friends", Friends(a, b) ? 1 : 0) + "</friend_info>"));
    }

    string SetFbml(Call c)
    {
        var uid = User(c.Opt("uid") ?? c.Uid);
        if (!AppUser(uid)) throw new ApiError(200, "Permissions error: the user has not added the application");
        var parts = new[] { "profile", "profile_action", "mobile_fbml" }.Where(k => c.Opt(k) != null).ToList();
        if (parts.Count == 0) throw new ApiError(100, "Invalid parameter: no FBML given");
        var box = Obj(Obj(g, "profile_fbml"), uid);
        foreach (var part in parts) box[part] = c.Opt(part);
        return "1";
    }

    // uid (or else the session's user, when no gids) is a member, admin or officer; gids lists groups.
    string GroupsGet(Call c)
    {
        var gids = c.List("gids");
        var uid = c.Opt("uid") ?? (gids.Count == 0 ? c.Uid : null);
        return string.Concat(Items("groups").Where(x =>
                (uid == null || new[] { "members", "admins", "officers" }.Any(l => Ids(x[l]).Contains(uid))) &&
                (gids.Count == 0 || gids.Contains(S(x["gid"]))))
            .Select(x => Fields("group", x, GroupFields)));
    }

    // Counts from the user's inbox; invites are the events and groups where the user has not replied.
    string NotificationsGet(Call c)
    {
        string Counts(string kind) => $"<{kind}>" + E("unread", S(g["inbox"]?[c.Uid]?[kind]?["unread"] ?? 0)) +
                                      E("most_recent", S(g["inbox"]?[c.Uid]?[kind]?["most_recent"] ?? 0)) + $"</{kind}>";
        string Invites(string list, string id) => string.Concat(Items(list).Where(x => Ids(x["not_replied"]).Contains(c.Uid)).Select(x => E(id, S(x[id]))));
        return Counts("messages") + Counts("pokes") + Counts("shares") +
               "<friend_requests list=\"true\">" + Uids(Ids(g["friend_requests"]?[c.Uid])) + "</friend_requests>" +
               "<group_invites list=\"true\">" + Invites("groups", "gid") + "</group_invites>" +
               "<event_invites list=\"true\">" + Invites("events", "eid") + "</event_invites>";
    }

    // Sent to the recipients who are the sender's friends or have added the application.
    string NotificationsSend(Call c)
    {
        var to = c.List("to_ids");
        var text = c.Need("notification");
        if (to.Count == 0) throw new ApiError(100, "Invalid parameter: to_ids");
        var sent = to.Distinct().Where(u => Find("users", "uid", u) != null && (Friends(c.Uid, u) || AppUser(u))).ToList();
        foreach (var u in sent) Arr(g, "notifications").Add(new JsonObject { ["from"] = c.Uid, ["to"] = u, ["notification"] = text, ["time"] = Now });
        return string.Join(",", sent);
    }

    // Sent to the recipients who have added the application. The library names the subject "Subject".
    string SendEmail(Call c)
    {
        var to = c.List("recipients");
        var subject = c.Need("Subject");
        var body = c.Opt("body");
        var fbml = c.Opt("fbml");
        if (to.Count == 0 || to.Count > 100) throw new ApiError(100, "Invalid parameter: recipients");
        if (body == null && fbml == null) throw new ApiError(100, "Invalid parameter: body or fbml");
        var sent = to.Distinct().Where(AppUser).ToList();
        foreach (var u in sent) Arr(g, "emails").Add(new JsonObject { ["from"] = c.Uid, ["to"] = u, ["subject"] = subject, ["body"] = fbml ?? body, ["time"] = Now });
        return string.Join(",", sent);
    }

    string CreateAlbum(Call c)
    {
        var album = new JsonObject
        {
            ["aid"] = NextId("albums", "aid"), ["owner"] = c.Uid, ["name"] = c.Need("name"),
            ["location"] = c.Opt("location") ?? "", ["description"] = c.Opt("description") ?? "", ["created"] = Now,
        };
        Arr(g, "albums").Add(album);
        return Album(album);
    }

    // Photos that match every filter given: subj_id tagged, in album aid, among pids.
    string PhotosGet(Call c)
    {
        var subject = c.Opt("subj_id");
        var aid = c.Opt("aid");
        var pids = c.List("pids");
        if (subject == null && aid == null && pids.Count == 0) throw new ApiError(100, "Invalid parameter: subj_id, aid or pids");
        return string.Concat(Items("photos").Where(p => (subject == null || Tagged(p, subject)) &&
                (aid == null || S(p["aid"]) == aid) && (pids.Count == 0 || pids.Contains(S(p["pid"]))))
            .Select(p => "<photo>" + Photo(p, PhotoFields) + "</photo>"));
    }

    // A tag of a user has its subject and the user's name as text; a free tag has an empty subject.
    string GetTags(Call c)
    {
        var pids = c.List("pids");
        if (pids.Count == 0) throw new ApiError(100, "Invalid parameter: pids");
        var reply = new StringBuilder();
        foreach (var pid in pids)
            foreach (var tag in Each((Find("photos", "pid", pid) ?? throw new ApiError(121, "Invalid photo id"))["tags"]))
                reply.Append("<photo_tag>" + E("pid", pid) + E("subject", S(tag["subject"])) +
                    E("text", S(tag["subject"]) != "" ? Name(S(tag["subject"])) : S(tag["text"])) +
                    E("xcoord", S(tag["xcoord"])) + E("ycoord", S(tag["ycoord"])) + E("created", S(tag["created"])) + "</photo_tag>");
        return reply.ToString();
    }

    // The tagger owns the photo or is the owner's friend; x and y are percentages of the picture.
    string AddTag(Call c)
    {
        var photo = Find("photos", "pid", c.Need("pid")) ?? throw new ApiError(121, "Invalid photo id");
        var owner = S(Find("albums", "aid", S(photo["aid"]))?["owner"]);
        var uid = c.Opt("tag_uid");
        var text = c.Opt("tag_text");
        if (owner != c.Uid && !Friends(owner, c.Uid)) throw new ApiError(200, "Permissions error");
        if ((uid == null) == (text == null)) throw new ApiError(100, "Invalid parameter: tag_uid or tag_text");
        if (uid != null && Find("users", "uid", uid) == null) throw new ApiError(322, "Invalid photo tag subject");
        if (!double.TryParse(c.Need("x"), CultureInfo.InvariantCulture, out var x) || x is < 0 or > 100 ||
            !double.TryParse(c.Need("y"), CultureInfo.InvariantCulture, out var y) || y is < 0 or > 100)
            throw new ApiError(100, "Invalid parameter: x and y are percentages");
        Arr(photo, "tags").Add(new JsonObject { ["subject"] = uid ?? "", ["text"] = text ?? "", ["xcoord"] = x, ["ycoord"] = y, ["created"] = Now });
        return "1";
    }

    // Into album aid, which must be the user's, or else into the application's album of the user.
    string Upload(Call c)
    {
        var file = c.File ?? [];
        var image = file.AsSpan().StartsWith(new byte[] { 0xFF, 0xD8, 0xFF }) || file.AsSpan().StartsWith("\x89PNG"u8) || file.AsSpan().StartsWith("GIF8"u8);
        if (!image) throw new ApiError(324, "Missing or invalid image file");
        var album = c.Opt("aid") is string aid ? Find("albums", "aid", aid) : Items("albums").FirstOrDefault(a =>
            S(a["owner"]) == c.Uid && S(a["name"]) == S(g["app"]!["name"]) + " Photos");
        if (c.Opt("aid") != null && S(album?["owner"]) != c.Uid) throw new ApiError(120, "Invalid album id");
        if (album == null)
        {
            album = new JsonObject { ["aid"] = NextId("albums", "aid"), ["owner"] = c.Uid, ["name"] = S(g["app"]!["name"]) + " Photos", ["location"] = "", ["description"] = "", ["created"] = Now };
            Arr(g, "albums").Add(album);
        }
        // Only the upload's byte count is stored, not the image itself. The real photos.upload
        // kept the uploaded picture.
        var photo = new JsonObject { ["pid"] = NextId("photos", "pid"), ["aid"] = S(album["aid"]), ["caption"] = c.Opt("caption") ?? "", ["created"] = Now, ["bytes"] = file.Length, ["tags"] = new JsonArray() };
        Arr(g, "photos").Add(photo);
        return Photo(photo, PhotoFields);
    }

    // An old id maps to the user's id; a user's id maps to itself.
    string DecodeIds(Call c)
    {
        var ids = c.List("ids");
        if (ids.Count == 0) throw new ApiError(100, "Invalid parameter: ids");
        return string.Concat(ids.Select(id => "<id_map>" + E("old_id", id) + E("new_id",
            g["old_ids"]?[id] is JsonNode known ? S(known) : Find("users", "uid", id) != null ? id : throw new ApiError(100, "Invalid parameter: unknown id " + id)) + "</id_map>"));
    }

    string GetInfo(Call c)
    {
        var uids = c.List("uids");
        var fields = c.List("fields");
        if (uids.Count == 0 || fields.Count == 0) throw new ApiError(100, "Invalid parameter: uids and fields");
        if (fields.FirstOrDefault(f => !ProfileFields.Contains(f)) is string unknown) throw new ApiError(100, "Invalid parameter: field " + unknown);
        return string.Concat(uids.Select(u => Find("users", "uid", u)).OfType<JsonObject>().Select(user =>
            "\n<user>" + string.Concat(fields.Select(f => f switch
            {
                "is_app_user" => E(f, AppUser(S(user["uid"])) ? 1 : 0),
                "pic" or "pic_small" or "pic_big" => E(f, $"http://profile.ak.facebook.com/profile/{S(user["uid"])}/{f}.jpg?v=1&t={S(user["profile_update_time"])}"),
                _ => Xml(f, user[f]),
            })) + "</user>"));
    }

    string HasAppPermission(Call c)
    {
        var permission = c.Need("ext_perm");
        if (permission is not ("status_update" or "photo_upload" or "create_listing")) throw new ApiError(100, "Invalid parameter: ext_perm");
        return Ids(g["app"]!["permissions"]?[c.Uid]).Contains(permission) ? "1" : "0";
    }

    // status sets the text; clear=1 clears it.
    string SetStatus(Call c)
    {
        if (!Ids(g["app"]!["permissions"]?[c.Uid]).Contains("status_update"))
            throw new ApiError(250, "Updating status requires the extended permission status_update");
        var message = c.Opt("clear") == "1" ? "" : c.Need("status");
        Find("users", "uid", c.Uid)!["status"] = new JsonObject { ["message"] = message, ["time"] = Now };
        return "1";
    }

    // The graph.
    IEnumerable<JsonObject> Items(string list) => Each(g[list]);
    static IEnumerable<JsonObject> Each(JsonNode? list) => (list as JsonArray ?? []).OfType<JsonObject>();
    JsonObject? Find(string list, string key, string id) => Items(list).FirstOrDefault(o => S(o[key]) == id);
    string User(string uid) => Find("users", "uid", uid) != null ? uid : throw new ApiError(110, "Invalid user id");
    string Name(string uid) => S(Find("users", "uid", uid)?["first_name"]) + " " + S(Find("users", "uid", uid)?["last_name"]);
    bool AppUser(string uid) => Ids(g["app"]!["users"]).Contains(uid);
    bool Friends(string a, string b) => FriendsOf(a).Contains(b);
    List<string> FriendsOf(string uid) => (g["friendships"] as JsonArray ?? []).OfType<JsonArray>().Select(Ids)
        .Where(pair => pair.Contains(uid)).Select(pair => pair[0] == uid ? pair[1] : pair[0]).ToList();
    static bool Tagged(JsonObject photo, string uid) => Each(photo["tags"]).Any(t => S(t["subject"]) == uid);
    static string? Rsvp(JsonObject e, string uid) => RsvpLists.FirstOrDefault(l => Ids(e[l]).Contains(uid));
    string NextId(string list, string key) => (Items(list).Select(o => long.Parse(S(o[key]))).DefaultIfEmpty(0).Max() + 1).ToString();

    string Album(JsonObject a)
    {
        var photos = Items("photos").Where(p => S(p["aid"]) == S(a["aid"])).ToList();
        var modified = photos.Select(p => (long)Seconds(S(p["created"]))).Append((long)Seconds(S(a["created"]))).Max();
        return E("aid", S(a["aid"])) + E("cover_pid", photos.Count > 0 ? S(photos[0]["pid"]) : "0") + E("owner", S(a["owner"])) +
               E("name", S(a["name"])) + E("created", S(a["created"])) + E("modified", modified) + E("description", S(a["description"])) +
               E("location", S(a["location"])) + E("link", $"http://www.facebook.com/album.php?aid={S(a["aid"])}&id={S(a["owner"])}") +
               E("size", photos.Count);
    }

    string Photo(JsonObject p, IEnumerable<string> fields)
    {
        var owner = S(Find("albums", "aid", S(p["aid"]))?["owner"]);
        var src = $"http://photos.ak.facebook.com/photos/{S(p["aid"])}/{S(p["pid"])}";
        return string.Concat(fields.Select(f => E(f, f switch
        {
            "owner" => owner,
            "src" => src + ".jpg",
            "src_big" => src + "_n.jpg",
            "src_small" => src + "_s.jpg",
            "link" => $"http://www.facebook.com/photo.php?pid={S(p["pid"])}&id={owner}",
            _ => S(p[f]),
        })));
    }

    static string Members(JsonObject? o, params string[] lists) => o == null
        ? throw new ApiError(100, "Invalid parameter: no such id")
        : string.Concat(lists.Select(l => $"<{l} list=\"true\">" + Uids(Ids(o[l])) + $"</{l}>"));

    // XML and JSON helpers.
    static string Root(string name, bool list, string body) =>
        "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<" + name + " xmlns=\"http://api.facebook.com/1.0/\" " +
        "xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" " +
        "xsi:schemaLocation=\"http://api.facebook.com/1.0/ http://api.facebook.com/1.0/facebook.xsd\"" +
        (list ? " list=\"true\"" : "") + ">" + body + "</" + name + ">";
    // Items of a list start on a new line, as in the real service's replies: ProcessEvents,
    // ProcessGroups and ProcessProfiles fail on an item whose tag directly follows the one before.
    static string Fields(string element, JsonObject o, string[] names) => $"\n<{element}>" + string.Concat(names.Select(n => Xml(n, o[n]))) + $"</{element}>";
    static string Xml(string name, JsonNode? v) => v switch
    {
        JsonObject o => $"<{name}>" + string.Concat(o.Select(kv => Xml(kv.Key, kv.Value))) + $"</{name}>",
        JsonArray a => $"<{name} list=\"true\">" + string.Concat(a.Select(i => Xml(ItemNames[name], i))) + $"</{name}>",
        null when ItemNames.ContainsKey(name) => $"<{name} list=\"true\"></{name}>",
        _ => E(name, S(v)),
    };
    static string E(string name, object value) => $"<{name}>{Esc(Convert.ToString(value, CultureInfo.InvariantCulture) ?? "")}</{name}>";
    static string Esc(string text) => text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
    static string Uids(IEnumerable<string> ids) => string.Concat(ids.Select(id => E("uid", id)));
    static string S(JsonNode? n) => n is JsonValue v && v.TryGetValue<string>(out var s) ? s : n?.ToJsonString() ?? "";
    static List<string> Ids(JsonNode? list) => (list as JsonArray ?? []).Select(S).ToList();
    static double Seconds(string? text) => double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : 0;
    static JsonObject Obj(JsonObject parent, string key) => parent[key] as JsonObject ?? (JsonObject)(parent[key] = new JsonObject())!;
    static JsonArray Arr(JsonObject parent, string key) => parent[key] as JsonArray ?? (JsonArray)(parent[key] = new JsonArray())!;
    static long Now => DateTimeOffset.UtcNow.ToUnixTimeSeconds();
    static string NewKey() => Convert.ToHexStringLower(RandomNumberGenerator.GetBytes(16));
}
