' The caller's part of a desktop application that uses FacebookRestClient: with the application's
' key and secret it signs in, prints the user's name and friends, and sets the user's status.
' Usage: Example.exe API_KEY SECRET (run.sh beside this file runs it against the stand-in).
Module Program

    Function Main(Args As String()) As Integer
        If Args.Length <> 2 Then
            Console.Error.WriteLine("usage: Example.exe API_KEY SECRET")
            Return 2
        End If

        Try
            Dim Client As New FacebookRestClient(Args(0), Args(1))
            Client.authCreateToken()
            ' A real application sends the user to Client.UserLogonURL here, to sign in and allow it.
            Client.authGetSession()

            Dim User As New FacebookRestClient.FacebookProfile
            Client.usersGetInfo(Client.CurrentUserID, User)
            Console.WriteLine("Signed in as " & User.Firstname & " " & User.Lastname)

            Dim FriendIDs() As String = Nothing
            Dim Friends() As FacebookRestClient.FacebookProfile = Nothing
            Dim Count = Client.friendsGet(FriendIDs)
            If Count > 0 Then Client.usersGetInfo(FriendIDs, Friends)
            Console.WriteLine("Friends (" & Count & "):")
            For i = 0 To Count - 1
                Console.WriteLine("  " & Friends(i).Firstname & " " & Friends(i).Lastname)
            Next

            Client.usersSetStatus("is trying the FacebookRestClient example")
            Console.WriteLine("Status set.")
            Return 0
        Catch e As Exception
            Console.Error.WriteLine(e.Message)
            Return 1
        End Try
    End Function

End Module
