''' <summary>
''' One test for each job of FacebookRestClient, called as a caller calls it, against the stand-in
''' for Facebook's REST server. The expected values come from stubs/facebook-graph.json, where the
''' signed-in user is Alice (1001), whose friends are Bob (1002), Carol (1003) and Dave (1004).
''' </summary>
Public Class ApiMethodTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own client
    ''' signed in through StandIn.SignedIn, and a test that turns off UseStructuredExceptions
    ''' changes only its own client.
    ''' </summary>
    Private ReadOnly Client As FacebookRestClient = StandIn.SignedIn()

#Region " Auth and FBML "

    <Fact>
    Public Sub AuthCreateTokenThenGetSession()
        ' A new client is built here because the shared field has already used its token to get a
        ' session.
        Dim Fresh As New FacebookRestClient(StandIn.ApiKey, StandIn.Secret)
        Dim Token = Fresh.authCreateToken()
        ' UserLogonURL carries the token from authCreateToken between & separators, so the URL is
        ' only complete once a token exists.
        Assert.Contains("&auth_token=" & Token & "&", Fresh.UserLogonURL)
        Assert.True(Fresh.authGetSession())
        Assert.Equal("1001", Fresh.CurrentUserID)
        ' With structured exceptions off, a refused call returns False instead of throwing, so the
        ' second exchange of the same token can be checked with Assert.False.
        Fresh.UseStructuredExceptions = False
        Assert.False(Fresh.authGetSession(Token))
    End Sub

    <Fact>
    Public Sub FbmlRefreshImgSrc()
        Assert.True(Client.fbmlRefreshImgSrc("http://apps.example.org/standin/logo.png"))
        Client.UseStructuredExceptions = False
        ' The bare file name fails where the absolute URL at 67 succeeds.
        Assert.False(Client.fbmlRefreshImgSrc("logo.png"))
    End Sub

    <Fact>
    Public Sub FbmlRefreshRefUrl()
        Assert.True(Client.fbmlRefreshRefUrl("http://apps.example.org/standin/news.fbml"))
    End Sub

    <Fact>
    Public Sub FbmlSetRefHandle()
        Assert.True(Client.fbmlSetRefHandle("news", "<b>Version 1.0</b>"))
    End Sub

#End Region

#Region " Feed and FQL "

    <Fact>
    Public Sub FeedPublishStoryToUser()
        Dim Items() As FB.FeedItem = {New FB.FeedItem With {.ImageLocation = "http://apps.example.org/a.png", .ImageLink = "http://apps.example.org/"}}
        Assert.True(Client.feedPublishStoryToUser("wrote a test", "It passed.", Items))
        ' Assert.Throws checks for exactly Exception, so the library must raise the base type. A
        ' 61-character title is refused while the default UseStructuredExceptions is still on.
        Assert.Throws(Of Exception)(Function() Client.feedPublishStoryToUser(New String("x"c, 61), Items))
    End Sub

    <Fact>
    Public Sub FeedPublishActionOfUser()
        ' Nothing for the feed items is accepted.
        Assert.True(Client.feedPublishActionOfUser("ran the tests", Nothing))
    End Sub

    <Fact>
    Public Sub FeedPublishTemplatizedActionSendsTheTargets()
        Assert.True(Client.feedPublishTemplatizedAction("1001", "{actor} waved at {target}.", "", New String() {"1002", "1003"}))
        ' The targets 1002 and 1003 are friends of 1001, but 1005 is not, and that call throws.
        Assert.Throws(Of Exception)(Function() Client.feedPublishTemplatizedAction("1001", "{actor} waved at {target}.", "", New String() {"1005"}))
    End Sub

    <Fact>
    Public Sub FqlQueryOfPhotosByAlbumOrSubject()
        Dim Photos() As FB.Photo = Nothing
        ' The album IDs and the subject 1001 together give the four photos 5001 to 5004, in that
        ' order.
        Assert.Equal(4, Client.photosGet(New String() {"2001"}, "1001", Photos))
        Assert.Equal({"5001", "5002", "5003", "5004"}, Photos.Select(Function(p) p.PhotoID))
        ' fqlQuery returns the reply's XML text without parsing it, so the test looks for the
        ' element inside the string.
        Assert.Contains("<pid>5003</pid>", Client.fqlQuery("SELECT pid FROM photo WHERE (aid=2002) "))
    End Sub

#End Region

#Region " Events, friends, groups, profile "

    <Fact>
    Public Sub EventsGetEachWay()
        Dim Events() As FB.FacebookEvent = Nothing
        ' The same Events array is filled again by each overload: all events, events with one RSVP
        ' status, events with the given IDs, and events in a time window.
        Assert.Equal(3, Client.eventsGet(Events))
        Assert.Equal(1, Client.eventsGet(FB.RSVPStatus.Declined, Events))
        Assert.Equal("Chess evening", Events(0).Name)
        Assert.Equal(2, Client.eventsGet(New String() {"3002", "3004"}, Events))
        Assert.Equal(1, Client.eventsGet(New Date(2008, 6, 1), New Date(2008, 6, 30), Events))
        Dim One As FB.FacebookEvent = Nothing
        ' The single-ID overload returns a Boolean and fills one event, including its venue's city
        ' and street.
        Assert.True(Client.eventsGet("3001", One))
        Assert.Equal("Launch party", One.Name)
        Assert.Equal("Palo Alto", One.Venue.City)
        Assert.Equal("1 Main Street", One.Venue.Street)
    End Sub

    <Fact>
    Public Sub EventsGetMembersCountsEachReply()
        Dim Members() As FB.EventMembership = Nothing
        Assert.Equal(4, Client.eventsGetMembers("3001", Members))
        Assert.Equal(FB.RSVPStatus.Unsure, Members.Single(Function(m) m.UserID = "1003").RSVPStatus)
        ' Event 3004 has no members, so the count is 0.
        Assert.Equal(0, Client.eventsGetMembers("3004", Members))
    End Sub

    <Fact>
    Public Sub FriendsGet()
        Dim Friends() As String = Nothing
        Assert.Equal(3, Client.friendsGet(Friends))
        Assert.Equal({"1002", "1003", "1004"}, Friends)
    End Sub

    <Fact>
    Public Sub FriendsGetAppUsers()
        Dim Friends() As String = Nothing
        Assert.Equal(2, Client.friendsGetAppUsers(Friends))
        ' Only the friends who use the application come back, so 1003 is left out of the result at
        ' 143.
        Assert.Equal({"1002", "1004"}, Friends)
    End Sub

    <Fact>
    Public Sub FriendsAreFriends()
        Assert.True(Client.friendsAreFriends("1003", "1004"))
        Assert.False(Client.friendsAreFriends("1002", "1003"))
        Dim Relations() As FB.FriendRelation = Nothing
        ' The two arrays are paired index by index: (1001, 1002) are friends and (1005, 1001) are
        ' not, which gives one relation per pair.
        Assert.Equal(2, Client.friendsAreFriends({"1001", "1005"}, {"1002", "1001"}, Relations))
        Assert.Equal({True, False}, Relations.Select(Function(r) r.AreFriends))
    End Sub

    <Fact>
    Public Sub ProfileSetFBMLThenGetFBML()
        Assert.True(Client.profileSetFBML("<b>Alice's apps</b>"))
        ' The library leaves the reply's entities encoded.
        Assert.Equal("&lt;b&gt;Alice's apps&lt;/b&gt;", Client.profileGetFBML())
        ' With a user ID, the profile markup of that user is read instead of the signed-in user's,
        ' and decoding it gives the original tags back.
        Assert.Equal("<b>Bob bakes bread.</b>", WebUtility.HtmlDecode(Client.profileGetFBML("1002")))
    End Sub

    <Fact>
    Public Sub GroupsGetEachWay()
        Dim Groups() As FB.FacebookGroup = Nothing
        ' With no argument, the groups are those of the signed-in user, with the venue filled in.
        ' The other forms take a user ID, a list of group IDs, or one group ID.
        Assert.Equal(1, Client.groupsGet(Groups))
        Assert.Equal("200 University Avenue", Groups(0).Venue.Street)
        Assert.Equal("Palo Alto", Groups(0).Venue.City)
        Assert.Equal(1, Client.groupsGet("1004", Groups))
        Assert.Equal("Chess Club", Groups(0).Name)
        Assert.Equal(2, Client.groupsGet(New String() {"4002", "4003"}, Groups))
        Dim One As FB.FacebookGroup = Nothing
        Assert.True(Client.groupsGet("4001", One))
        Assert.Equal("REST API Developers", One.Name)
    End Sub

    <Fact>
    Public Sub GroupGetMembersCountsEachRole()
        Dim Members() As FB.GroupMembership = Nothing
        ' Members 1001, 1002, 1003; officer 1002; admin 1001; not replied 1004.
        Assert.Equal(6, Client.groupGetMembers("4001", Members))
        ' User 1002 is counted both as a member and as an officer, so each role gives its own
        ' entry and the total is 6.
        Assert.Equal({"1002"}, Members.Where(Function(m) m.MembershipType = FB.MembershipType.Officer).Select(Function(m) m.UserID))
        Assert.Equal(0, Client.groupGetMembers("4003", Members))
    End Sub

#End Region

#Region " Notifications "

    <Fact>
    Public Sub NotificationsGet()
        Dim Stats As FB.Statistics = Nothing
        ' One call fills the unread counts and the pending friend, group and event invitations.
        Assert.True(Client.notificationsGet(Stats))
        Assert.Equal(2, Stats.UnreadMessages)
        Assert.Equal(1, Stats.UnreadPokes)
        Assert.Equal(4, Stats.UnreadShares)
        Assert.Equal({"1006"}, Stats.FriendRequests)
        Assert.Equal({"4002"}, Stats.GroupInvites)
        Assert.Equal({"3003"}, Stats.EventInvites)
    End Sub

    <Fact>
    Public Sub NotificationsSendReachesFriendsAndAppUsers()
        Dim Received() As String = Nothing
        ' Of the three IDs, only 1002 and 1004 receive the notification. The count is 2, and only
        ' the first two entries of Received are compared.
        Assert.Equal(2, Client.notificationsSend({"1002", "1004", "1006"}, "tried the app", Received))
        Assert.Equal({"1002", "1004"}, Received.Take(2))
        Assert.Equal(0, Client.notificationsSend({"1006"}, "tried the app", Received))
    End Sub

    <Fact>
    Public Sub NotificationsSendEMailReachesAppUsers()
        Dim Received() As String = Nothing
        ' Only 1002 receives the mail, so sending to 1003 alone at 222 reaches no one and returns
        ' 0.
        Assert.Equal(1, Client.notificationsSendEMail({"1002", "1003"}, "Hello", "Plain text", "", Received))
        Assert.Equal("1002", Received(0))
        Assert.Equal(0, Client.notificationsSendEMail({"1003"}, "Hello", "Plain text", "", Received))
    End Sub

#End Region

#Region " Photos "

    <Fact>
    Public Sub PhotosGetAlbums()
        Dim Albums() As FB.PhotoAlbum = Nothing
        ' The test asks for at least two albums because PhotosCreateAlbum adds albums to the same
        ' graph, and the order of the tests is not fixed.
        Assert.True(Client.photosGetAlbums("1001", Albums) >= 2)
        Dim Party = Albums.Single(Function(a) a.AlbumID = "2001")
        Assert.Equal("Launch Party", Party.Name)
        Assert.Equal(2, Party.Size)
        Assert.Equal("5001", Party.CoverPhotoID)
    End Sub

    <Fact>
    Public Sub PhotosCreateAlbum()
        Dim Album As FB.PhotoAlbum = Nothing
        ' The name, location and description sent come back in the new album.
        Assert.True(Client.photosCreateAlbum("Summer", "Brighton", "Beach days", Album))
        Assert.Equal({"Summer", "Brighton", "Beach days"}, {Album.Name, Album.Location, Album.Description})
        Dim Albums() As FB.PhotoAlbum = Nothing
        Client.photosGetAlbums("1001", Albums)
        ' The new album is found again by its returned AlbumID, and it starts with no photos.
        Assert.Equal(0, Albums.Single(Function(a) a.AlbumID = Album.AlbumID).Size)
    End Sub

    <Fact>
    Public Sub PhotosGetBySubject()
        Dim Photos() As FB.Photo = Nothing
        Assert.Equal(2, Client.photosGet("1002", Photos))
        Assert.Equal("Cutting the cake", Photos(0).Caption)
        ' Each photo's Link joins its pid with the owner's ID.
        Assert.Equal("http://www.facebook.com/photo.php?pid=5001&id=1001", Photos(0).Link)
    End Sub

    <Fact>
    Public Sub PhotosGetByAlbumAndPhotoIds()
        Dim Photos() As FB.Photo = Nothing
        ' Nothing for the photo IDs gives the whole album, with 2 photos. A list of IDs narrows
        ' the result to those photos.
        Assert.Equal(2, Client.photosGet("2001", Nothing, Photos))
        Assert.Equal(1, Client.photosGet("2001", {"5002"}, Photos))
        Assert.Equal("The crowd", Photos(0).Caption)
    End Sub

    <Fact>
    Public Sub PhotosGetTags()
        Dim Tags() As FB.PhotoTag = Nothing
        Assert.Equal(2, Client.photosGetTags("5001", Tags))
        ' A tag's User holds either a user ID or free text, and its Position is a Point.
        Assert.Equal({"1002", "the cake"}, Tags.Select(Function(t) t.User))
        Assert.Equal(New Point(50, 60), Tags(1).Position)
        ' The array form adds up the tags of all the photos: 2 on 5001 and 1 on 5003 give 3.
        Assert.Equal(3, Client.photosGetTags({"5001", "5003"}, Tags))
    End Sub

    <Fact>
    Public Sub PhotosAddTagOfUserAndOfText()
        Dim ByUser As New FB.PhotoTag With {.PhotoID = "5002", .User = "1003", .Position = New Point(10, 20)}
        Dim ByText As New FB.PhotoTag With {.PhotoID = "5002", .User = "balloons", .Position = New Point(80, 5)}
        Assert.True(Client.photosAddTag(ByUser))
        Assert.True(Client.photosAddTag(ByText))
        Dim Tags() As FB.PhotoTag = Nothing
        ' Exactly two tags are read back from photo 5002, one for a user ID and one for text, in
        ' the order they were added.
        Assert.Equal(2, Client.photosGetTags("5002", Tags))
        Assert.Equal({"1003", "balloons"}, Tags.Select(Function(t) t.User))
    End Sub

    <Fact>
    Public Sub PhotosUpload()
        Dim Info As FB.Photo = Nothing
        Using Picture As New Bitmap(1208, 906)
            ' The picture is uploaded into album 2002 with a caption that has an apostrophe and a
            ' non-ASCII letter. Info is filled from the reply.
            Assert.True(Client.photosUpload("2002", "Zoë's sunset", Picture, Info))
        End Using
        Assert.Equal({"2002", "Zoë's sunset", "1001"}, {Info.AlbumID, Info.Caption, Info.Owner})
        Dim Photos() As FB.Photo = Nothing
        ' The new photo can be found by its returned PhotoID in the album it was uploaded to.
        Assert.Equal(1, Client.photosGet("2002", {Info.PhotoID}, Photos))
    End Sub

#End Region

#Region " Update and users "

    <Fact>
    Public Sub UpdateDecodeIDs()
        Dim Maps() As FB.UpdateIDMapping = Nothing
        ' 70001 maps to 1002, and 1004 maps to itself.
        Assert.Equal(2, Client.updateDecodeIDs({"70001", "1004"}, Maps))
        Assert.Equal({"1002", "1004"}, Maps.Select(Function(m) m.NewID))
    End Sub

    <Fact>
    Public Sub UsersGetInfoReadsEachProfile()
        Dim Profiles() As FB.FacebookProfile = Nothing
        ' Alice comes after Bob, whose meeting_sex and meeting_for hold fewer entries.
        Assert.Equal(2, Client.usersGetInfo({"1002", "1001"}, Profiles))
        ' The profiles come back in request order, so index 1 is user 1001.
        Dim Alice = Profiles(1)
        Assert.Equal("Alice Archer", Alice.Firstname & " " & Alice.Lastname)
        Assert.Equal(FB.Gender.Female, Alice.Gender)
        ' The multi-valued fields are combined into flag values with Or.
        Assert.Equal(FB.Gender.Male Or FB.Gender.Female, Alice.LookingForGenders)
        Assert.Equal(FB.LookingFor.Friendship Or FB.LookingFor.Dating, Alice.LookingFor)
        Assert.Equal(FB.RelationshipStatus.InARelationship, Alice.RelationshipStatus)
        Assert.Equal("Leeds", Alice.HometownLocation.City)
        Assert.Equal("Stanford", Alice.Affiliations(0).Name)
        ' The concentrations of one education entry arrive as a single comma-separated string.
        Assert.Equal({"Computer Science, Mathematics", "Cryptography"}, Alice.EducationInfo.Select(Function(s) s.Concentrations))
        Assert.Equal("Archer Software", Alice.WorkHistory(0).CompanyName)
        Assert.Equal("Leeds Grammar School", Alice.HighSchool1.Name)
        Assert.True(Alice.IsApplicationUser)
        Assert.Equal(17, Alice.WallCount)
        Assert.Equal("is baking", Profiles(0).CurrentStatus.Status)
    End Sub

    <Fact>
    Public Sub UsersGetLoggedInUser()
        Assert.Equal("1001", Client.usersGetLoggedInUser())
    End Sub

    <Fact>
    Public Sub UsersHasAppPermission()
        Assert.True(Client.usersHasAppPermission(FB.ApplicationPermission.PermissionToUpdateStatus))
        ' One permission is granted and the other is not, so the result depends on which
        ' permission is asked about.
        Assert.False(Client.usersHasAppPermission(FB.ApplicationPermission.PermissionToUploadPhotos))
    End Sub

    <Fact>
    Public Sub UsersIsAppAdded()
        Assert.True(Client.usersIsAppAdded())
    End Sub

    <Fact>
    Public Sub UsersSetStatusThenClear()
        Dim Alice As FB.FacebookProfile = Nothing
        ' The status holds %, +, &, = and a non-ASCII letter, so it round-trips only if each is
        ' encoded in the request. The reply still needs HtmlDecode.
        Assert.True(Client.usersSetStatus("is 100% sure + testing & 1 = 1 with Zoë", True))
        Client.usersGetInfo("1001", Alice)
        Assert.Equal("is 100% sure + testing & 1 = 1 with Zoë", WebUtility.HtmlDecode(Alice.CurrentStatus.Status))
        ' The overload that takes only the Boolean clears the status, which then reads back as an
        ' empty string.
        Assert.True(Client.usersSetStatus(True))
        Client.usersGetInfo("1001", Alice)
        Assert.Equal("", Alice.CurrentStatus.Status)
    End Sub

#End Region

End Class
