''' <summary>
''' Checks the URLs that FacebookRestClient builds without any request, for the key "key1": the
''' login page with an empty token before authCreateToken, its popup and skipcookie forms, the
''' code_gen page for an infinite session, and the extended-permission page, which is empty for the
''' value 3.
''' </summary>
Public Class LogonUrlTests

    Private ReadOnly Client As New FacebookRestClient("key1", "secret1")

    <Fact>
    Public Sub UserLogonURLInEachForm()
        Assert.Equal("http://api.facebook.com/login.php?api_key=key1&auth_token=&v=1.0", Client.UserLogonURL)
        Assert.Equal("http://api.facebook.com/login.php?api_key=key1&auth_token=&v=1.0&popup&skipcookie", Client.UserLogonURL(True, True))
        Assert.Equal("http://www.facebook.com/code_gen.php?api_key=key1&v=1.0", Client.UserLogonURL(InfiniteSession:=True))
    End Sub

    <Theory>
    <InlineData(FacebookRestClient.ApplicationPermission.PermissionToUpdateStatus, "status_update")>
    Public Sub ExtendedPermissionURLOfOnePermission(Permission As FacebookRestClient.ApplicationPermission, Name As String)
        Assert.Equal("http://www.facebook.com/authorize.php?api_key=key1&v=1.0&ext_perm=" & Name, Client.ExtendedPermissionURL(Permission))
    End Sub

    <Fact>
    Public Sub ExtendedPermissionURLOfACombinationIsEmpty()
        Assert.Equal("", Client.ExtendedPermissionURL(CType(3, FacebookRestClient.ApplicationPermission)))
    End Sub

End Class
