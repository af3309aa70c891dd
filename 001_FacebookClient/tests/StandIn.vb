' The tests share one stand-in and its graph, some of them write to it, and one counts its requests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The application and sign-in of the stand-in for Facebook's REST server (stubs/StandIn, over
''' stubs/facebook-graph.json), which test.sh starts and points http_proxy and https_proxy at.
''' </summary>
Public Module StandIn
    Public Const ApiKey As String = "5f1c0d2e8a9b4c7d6e3f2a1b0c9d8e7f"
    Public Const Secret As String = "a3b2c1d0e9f8a7b6c5d4e3f2a1b0c9d8"

    ' Signs in as a desktop application does; the stand-in gives the session to the graph's user 1001.
    Public Function SignedIn() As FacebookRestClient
        Dim Client As New FacebookRestClient(ApiKey, Secret)
        Client.authCreateToken()
        Client.authGetSession()
        Return Client
    End Function

    ' The number of REST requests the stand-in has had, from its own page.
    Public Function RequestCount() As Integer
        Return CInt(New WebClient().DownloadString("http://standin.invalid/requests"))
    End Function
End Module
