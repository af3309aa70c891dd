''' <summary>
''' The branches every API method rests on: service errors with and without exceptions, calls
''' before login, and a session carried from one client to another.
''' </summary>
Public Class BranchTests

    Private Members() As FacebookRestClient.EventMembership

    <Fact>
    Public Sub ServiceErrorThrowsWithCodeAndMethod()
        Dim Client = StandIn.SignedIn()
        ' The exception message names the REST method and error code 100, and ErrorReturned is set
        ' even though the call threw.
        Dim e = Assert.Throws(Of Exception)(Function() Client.eventsGetMembers("9999", Members))
        Assert.Contains("in the facebook.events.getMembers function. The error code returned was 100.", e.Message)
        Assert.True(Client.ErrorReturned)
    End Sub

    <Fact>
    Public Sub ServiceErrorWithoutExceptionsReturnsTheFailureValue()
        Dim Client = StandIn.SignedIn()
        Client.UseStructuredExceptions = False
        ' With exceptions off, the failure value 0 is returned and the code and method are kept.
        ' The next successful call at 383 clears ErrorReturned.
        Assert.Equal(0, Client.eventsGetMembers("9999", Members))
        Assert.True(Client.ErrorReturned)
        Assert.Equal(100, Client.LastErrorNumber)
        Assert.Equal("facebook.events.getMembers", Client.LastErrorFunction)
        Assert.Equal("1001", Client.usersGetLoggedInUser())
        Assert.False(Client.ErrorReturned)
    End Sub

    <Fact>
    Public Sub NetworkFailureIsAnError()
        Dim Client As New FacebookRestClient(StandIn.ApiKey, StandIn.Secret) With {.UseStructuredExceptions = False}
        Dim Proxy = WebRequest.DefaultWebProxy
        ' A proxy on port 1 makes the request fail to connect. DefaultWebProxy is shared by the
        ' whole process, so it is put back in Finally.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:1")
        Try
            Assert.False(Client.authGetSession("Q7XK2P"))
        Finally
            WebRequest.DefaultWebProxy = Proxy
        End Try
        Assert.False(Client.LoggedIn)
        ' No reply arrived, yet the client stays logged out and LastErrorFunction still names the
        ' method.
        Assert.Equal("facebook.auth.getSession", Client.LastErrorFunction)
    End Sub

    <Fact>
    Public Sub CodeGenCodeGivesAnInfiniteSessionOutsideUTC()
        Dim Zone = Environment.GetEnvironmentVariable("TZ")
        ' TZ is changed and the cached zone data is cleared so that the local zone is read again.
        ' A session with an expires of 0 must still count as infinite away from UTC.
        Environment.SetEnvironmentVariable("TZ", "Europe/Berlin")
        TimeZoneInfo.ClearCachedData()
        Try
            ' The stand-in gives the graph's session code an expires of 0.
            Dim Client As New FacebookRestClient(StandIn.ApiKey, StandIn.Secret)
            Assert.True(Client.authGetSession("Q7XK2P"))
            Assert.True(Client.InfiniteSession)
        Finally
            Environment.SetEnvironmentVariable("TZ", Zone)
            TimeZoneInfo.ClearCachedData()
        End Try
    End Sub

    <Fact>
    Public Sub GetXMLDataPastTheLastElementIsEmpty()
        Dim Client As New FacebookRestClient(StandIn.ApiKey, StandIn.Secret)
        ' Asking for an index past the last of two uid elements gives an empty string instead of
        ' an error.
        Assert.Equal("", Client.GetXMLData("<uid>1</uid><uid>2</uid>", "uid", 3))
    End Sub

    <Fact>
    Public Sub WrongSecretFailsTheSignature()
        Dim Client As New FacebookRestClient(StandIn.ApiKey, "not the secret") With {.UseStructuredExceptions = False}
        ' A wrong secret makes the signature fail with code 104, and the failure value is an empty
        ' token.
        Assert.Equal("", Client.authCreateToken())
        Assert.Equal(104, Client.LastErrorNumber)
        Assert.Equal("facebook.auth.createToken", Client.LastErrorFunction)
    End Sub

    <Fact>
    Public Sub MethodsBeforeLoginSendNothing()
        Dim Client As New FacebookRestClient(StandIn.ApiKey, StandIn.Secret)
        Dim Friends() As String = Nothing
        Dim Before = StandIn.RequestCount()
        Assert.Equal(0, Client.friendsGet(Friends))
        Assert.False(Client.usersSetStatus("is not signed in"))
        Assert.Equal("0", Client.usersGetLoggedInUser())
        Assert.False(Client.photosUpload(New Drawing.Bitmap(4, 4), Nothing))
        ' The request count has not changed, so each call made before login returned its failure
        ' value without contacting the server.
        Assert.Equal(Before, StandIn.RequestCount())
    End Sub

    <Fact>
    Public Sub CurrentSessionRestoresTheSession()
        Dim First = StandIn.SignedIn()
        Dim Friends() As String = Nothing
        First.friendsGet(Friends)

        ' The saved secret and call_id replace the constructor's; the stand-in refuses a wrong
        ' secret and a call_id that does not grow.
        Dim Saved = First.CurrentSession
        Dim Second As New FacebookRestClient(StandIn.ApiKey, "not the secret", Saved)
        Assert.Equal("1001", Second.CurrentUserID)
        Assert.Equal(3, Second.friendsGet(Friends))

        Dim Third As New FacebookRestClient(StandIn.ApiKey, StandIn.Secret)
        ' Assigning a saved session to a client that already exists logs it in with the same
        ' session key. Its call at 460 still succeeds after Second's calls.
        Third.CurrentSession = Second.CurrentSession
        Assert.True(Third.LoggedIn)
        Assert.Equal(First.SessionKey, Third.SessionKey)
        Assert.Equal(3, Third.friendsGet(Friends))
    End Sub

End Class
