Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Collections.Specialized

Partial Public Class FacebookRestClient

    'VARIABLES THAT UNDERLIE PROPERTIES OF THE CLASS
    Private Const ServerURL As String = "api.facebook.com/restserver.php"
    Private m_APIKey As String
    Private m_Secret As String

    Private m_LoggedIn As Boolean
    Private m_SessionKey As String
    Private m_AuthToken As String
    Private m_UID As String
    Private m_SessionExpires As DateTime
    Private m_RequestNumber As Integer

    Private m_LastErrorNumber As Integer
    Private m_LastErrorFunction As String
    Private m_LastErrorMessage As String
    Private m_FunctionLastError As Boolean
    Private m_UseExceptionBasedErrors As Boolean


    'New method without session information
    Public Sub New(ByVal APIKey As String, ByVal Secret As String)
        ' Randomize seeds Rnd from the system timer, so the random call_id steps differ between
        ' runs.
        Randomize()
        m_Secret = Secret
        m_APIKey = APIKey

        'By default the API calls WILL throw exceptions
        m_UseExceptionBasedErrors = True
    End Sub

    'New method with session information
    Public Sub New(ByVal APIKey As String, _
                   ByVal Secret As String, _
                   ByRef Session As SessionInformation)

        ' Exceptions are switched on before the session is restored. The CurrentSession setter
        ' calls the server, so a service error there throws out of this constructor.
        Randomize()
        m_Secret = Secret
        m_APIKey = APIKey

        'By default the API calls WILL throw exceptions
        m_UseExceptionBasedErrors = True

        'Restore the current session
        Me.CurrentSession = Session

    End Sub

    'Creates the URL required to send users to the Facebook logon page.
    Public ReadOnly Property UserLogonURL(Optional ByVal PopupWindow As Boolean = False, _
                                          Optional ByVal SkipCookie As Boolean = False, _
                                          Optional ByVal InfiniteSession As Boolean = False) As String
        Get
            ' The URL uses the token stored by authCreateToken or authGetSession. Before either
            ' has run, auth_token is sent empty.
            Dim URL As String

            URL = "http://api.facebook.com/login.php?api_key=" & m_APIKey & "&auth_token=" & m_AuthToken & "&v=1.0"
            If InfiniteSession Then
                ' The code generation page replaces the whole login URL, so this form sends no
                ' auth_token.
                URL = "http://www.facebook.com/code_gen.php?api_key=" & m_APIKey & "&v=1.0"
            End If

            If PopupWindow Then
                ' "popup" and "skipcookie" are sent as bare flags with no value.
                URL = URL & "&popup"
            End If

            If SkipCookie Then
                URL = URL & "&skipcookie"
            End If

            Return URL
        End Get
    End Property

    'Creates the URL required to send users to the Facebook permissions page.
    Public ReadOnly Property ExtendedPermissionURL(ByVal Permission As ApplicationPermission) As String
        Get
            ' Only single permission values match. A combination such as 3, or any other value,
            ' returns "".
            Select Case Permission
                Case ApplicationPermission.PermissionToCreateListings    'This permission doesn't work because of a bug in Facebook
                    Return "http://www.facebook.com/authorize.php?api_key=" & m_APIKey & "&v=1.0&ext_perm=create_listing"
                Case ApplicationPermission.PermissionToUpdateStatus
                    Return "http://www.facebook.com/authorize.php?api_key=" & m_APIKey & "&v=1.0&ext_perm=status_update"
                Case ApplicationPermission.PermissionToUploadPhotos
                    Return "http://www.facebook.com/authorize.php?api_key=" & m_APIKey & "&v=1.0&ext_perm=photo_upload"
            End Select

            Return ""
        End Get
    End Property

    'The current user's UID
    Public ReadOnly Property CurrentUserID() As String
        Get
            ' Returns "" when not logged in, even if a UID from an earlier session is still
            ' stored.
            If LoggedIn Then
                Return m_UID
            End If

            Return ""
        End Get
    End Property

    'The current session key
    Public ReadOnly Property SessionKey() As String
        Get
            Return m_SessionKey
        End Get
    End Property

    'Whether or not the current session is an infinite session
    Public ReadOnly Property InfiniteSession() As Boolean
        Get
            ' True when the stored expiry is exactly midnight on 1 Jan 1970, which the timestamp
            ' decoder returns for an empty or unreadable expires value, or that midnight in UTC
            ' shown in the local zone, which it returns for the expires of 0 an infinite session has.
            If m_SessionExpires = New DateTime(1970, 1, 1) Or _
               m_SessionExpires = New DateTime(1970, 1, 1).ToLocalTime() Then
                Return True
            End If

            Return False
        End Get
    End Property

    'Whether or not the class has a session in memory
    Public Property LoggedIn() As Boolean
        Get
            Return m_LoggedIn
        End Get
        Set(ByVal value As Boolean)
            ' Setting this does not contact the server or change the session key. It only controls
            ' whether the API methods run.
            m_LoggedIn = value
        End Set
    End Property

    'The last error number returned by Facebook, to be used if exception errors were suppressed
    Public ReadOnly Property LastErrorNumber() As Integer
        Get
            Return m_LastErrorNumber
        End Get
    End Property

    'The name of the last function that threw a Facebook error, to be used if exception errors were suppressed
    Public ReadOnly Property LastErrorFunction() As String
        Get
            Return m_LastErrorFunction
        End Get
    End Property

    'Indicates whether the last function returned an error
    'Use before checking LastErrorNumber or LastErrorFunction
    Public ReadOnly Property ErrorReturned() As Boolean
        Get
            ' Set by the last API method that got an error reply, and reset when the next API
            ' method starts, whether or not exceptions are on.
            Return m_FunctionLastError
        End Get
    End Property

    'Indicates whether or not the API class throws exceptions with descriptive error
    'text when an error occurs
    Public Property UseStructuredExceptions() As Boolean
        Get
            'Return if exceptions are to be used for errors
            Return m_UseExceptionBasedErrors
        End Get
        Set(ByVal value As Boolean)
            'Set whether or not the API class throws exceptions
            m_UseExceptionBasedErrors = value
        End Set
    End Property

    'Get a snapshot of the current session information in the class
    Public Property CurrentSession() As SessionInformation
        Get
            ' The snapshot holds what a later CurrentSession assignment needs to continue the same
            ' session: token, key, expiry, secret and the running call_id. It leaves out the UID
            ' and LoggedIn, which are set again on restore.
            Return New SessionInformation With _
                {.AuthToken = m_AuthToken, _
                .RequestNumber = m_RequestNumber, _
                .SessionKey = m_SessionKey, _
                .SessionExpires = m_SessionExpires, _
                .Secret = m_Secret}
        End Get
        Set(ByVal value As SessionInformation)
            'Copy the session information from the class into the variables
            m_AuthToken = value.AuthToken
            ' Restoring RequestNumber lets call_id keep growing from the saved value instead of
            ' starting again.
            m_RequestNumber = value.RequestNumber
            m_SessionKey = value.SessionKey
            m_SessionExpires = value.SessionExpires
            ' The secret in the snapshot replaces the one passed to the constructor, and all later
            ' signatures use it.
            m_Secret = value.Secret

            ' LoggedIn must be set before the UID lookup below, because usersGetLoggedInUser
            ' returns without calling the server when not logged in. That lookup is a network
            ' call; with exceptions on, a service error throws out of this setter.
            m_LoggedIn = True

            'Get the UID
            m_UID = usersGetLoggedInUser()
        End Set
    End Property

#Region " Facebook API Methods Exposed by the Framework "

#Region " Authentication API "

    'Create a new authentication token
    Public Function authCreateToken() As String
        ' Every API method follows this pattern. It resets the error state and makes the call. On
        ' an error reply it records the code, message and method name, then either throws, when
        ' exceptions are on, or returns the method's failure value.
        ClearLastError()        'Clear previous errors

        Dim Response As String = callRemoteMethod("facebook.auth.createToken")

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return ""
        End If

        'Return the authentication token
        m_AuthToken = GetXMLData(Response, "auth_createToken_response")
        Return m_AuthToken
    End Function

    'Get a new session for the supplied authentication token
    'Returns true if no errors occured, false if an error occured
    Public Function authGetSession(Optional ByVal AuthToken As String = "") As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure we used the class authentication token if one wasn't supplied
        If AuthToken = "" Then
            ' An empty argument uses the stored token; a non-empty one also replaces it for later
            ' calls.
            AuthToken = m_AuthToken
        Else    'Otherwise use the auth token that was supplied to the method
            m_AuthToken = AuthToken
        End If

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("auth_token", AuthToken)

        Dim Response As String = callRemoteMethod("facebook.auth.getSession", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        'Assign the new session information to the global variables
        m_SessionKey = GetXMLData(Response, "session_key")
        m_UID = GetXMLData(Response, "uid")
        ' An empty or unreadable expires value becomes 1 Jan 1970, which InfiniteSession reports
        ' as an infinite session.
        m_SessionExpires = DecodeFacebookTimestamp(GetXMLData(Response, "expires"))

        'Set the secret key if one was returned
        Dim Secret As String = GetXMLData(Response, "secret")
        ' The secret is replaced only when the reply holds a non-empty one, and later signatures
        ' then use it.
        If Secret <> "" Then
            m_Secret = Secret
        End If

        ' LoggedIn is set only after the key, UID and expiry are stored, so no API method runs
        ' with half a session.
        m_LoggedIn = True
        Return True
    End Function

#End Region

#Region " FBML API "

    'Refreshes the information about a web page at a specified URL
    'IMPORTANT: The URL MUST belong to a site at which has been explicitly specified
    '           in the website field in the developer application.
    Public Function fbmlRefreshImgSrc(ByVal URL As String) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("url", URL)

        Dim Response As String = callRemoteMethod("facebook.fbml.refreshImgSrc", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off there is no early return. The error reply holds no
            ' fbml_refreshImgSrc_response element, so the check below gives False.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        ' The service answers "1" for success; any other text, or none, gives False.
        If GetXMLData(Response, "fbml_refreshImgSrc_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Refreshes the information about a web page at a specified URL
    'IMPORTANT: The URL MUST belong to a site at which has been explicitly specified
    '           in the website field in the developer application.
    Public Function fbmlRefreshRefUrl(ByVal URL As String) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("url", URL)

        Dim Response As String = callRemoteMethod("facebook.fbml.refreshRefUrl", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off the method falls through, and the missing response element makes
            ' the result False.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        If GetXMLData(Response, "fbml_refreshRefUrl_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Registers a FBML template in the specified handle
    Public Function fbmlSetRefHandle(ByVal Handle As String, _
                                     ByRef FBML As String) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("handle", Handle)
        Params.Add("fbml", FBML)

        Dim Response As String = callRemoteMethod("facebook.fbml.setRefHandle", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off the method falls through, and the missing response element makes
            ' the result False.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        If GetXMLData(Response, "fbml_setRefHandle_response") = "1" Then
            Return True
        End If

        Return False
    End Function

#End Region

#Region " Feed API "

    'Publish a story in the newsfeed of the logged in user
    Public Function feedPublishStoryToUser(ByVal Title As String, _
                                           ByVal Body As String, _
                                           ByRef FeedItems As FeedItem()) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("title", Title)

        ' The body parameter is left out entirely when it is empty.
        If Body <> "" Then
            Params.Add("body", Body)
        End If

        ' Images are added only when an array is passed, and ProcessImages sends at most four.
        If Not FeedItems Is Nothing Then
            ProcessImages(Params, FeedItems)
        End If

        Dim Response As String = callRemoteMethod("facebook.feed.publishStoryToUser", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off the method falls through, and the missing response element makes
            ' the result False.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        If GetXMLData(Response, "feed_publishStoryToUser_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Publish a story in the newsfeed of the logged in user
    'Body is an optional description of the event and is not included in this function call
    Public Function feedPublishStoryToUser(ByVal Title As String, _
                                           ByRef FeedItems As FeedItem()) As Boolean
        Return feedPublishStoryToUser(Title, "", FeedItems)
    End Function

    'Publish an action of the logged in user
    Public Function feedPublishActionOfUser(ByVal Title As String, _
                                            ByVal Body As String, _
                                            ByRef FeedItems As FeedItem()) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("title", Title)

        If Body <> "" Then
            Params.Add("body", Body)
        End If

        If Not FeedItems Is Nothing Then
            ProcessImages(Params, FeedItems)
        End If

        Dim Response As String = callRemoteMethod("facebook.feed.publishActionOfUser", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off the method falls through, and the missing response element makes
            ' the result False.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        If GetXMLData(Response, "feed_publishActionOfUser_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Publish an action of the logged in user
    'Body is an optional description of the event
    Public Function feedPublishActionOfUser(ByVal Title As String, _
                                            ByRef FeedItems As FeedItem()) As Boolean
        Return feedPublishActionOfUser(Title, "", FeedItems)
    End Function

    'Publish a tempatized action in the newsfeed of the user.
    'When publishing an action, a template such as "Adam threw a pie at Heather." is created,
    'and an optional image and headline link is added to the action line. In general, the
    'publishTemplatizedAction function was made to work with small static image sizes and binary strings
    Public Function feedPublishTemplatizedAction(ByVal Actor As String, _
                                                 ByVal TitleTemplate As String, _
                                                 ByVal BodyTemplate As String, _
                                                 ByVal BodyGeneral As String, _
                                                 ByRef FeedItems As FeedItem(), _
                                                 ByRef TargetIDs As String()) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("actor_id", Actor)
        Params.Add("title_template", TitleTemplate)

        ' Empty template parts are left out of the request rather than sent blank.
        If BodyTemplate <> "" Then
            Params.Add("body_template", BodyTemplate)
        End If

        If BodyGeneral <> "" Then
            Params.Add("body_general", BodyGeneral)
        End If

        'Add the images to the collection
        If Not FeedItems Is Nothing Then
            ProcessImages(Params, FeedItems)
        End If

        'Add the list of string templates to keep in the feed
        Dim TargetString As String = ""
        If Not TargetIDs Is Nothing Then
            Dim i As Integer
            For i = 0 To TargetIDs.Length - 1
                If TargetIDs(i) <> "" Then TargetString = TargetString & _
                    TargetIDs(i) & ","
            Next

            If Len(TargetString) > 1 Then
                TargetString = Mid(TargetString, 1, Len(TargetString) - 1)
            End If
            Params.Add("target_ids", TargetString)
        End If

        Dim Response As String = callRemoteMethod("facebook.feed.publishTemplatizedAction", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off the method falls through, and the missing response element makes
            ' the result False.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        If GetXMLData(Response, "feed_publishTemplatizedAction_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Publish a tempatized action in the newsfeed of the user.
    'When publishing an action, a template such as "Adam threw a pie at Heather." is created,
    'and an optional image and headline link is added to the action line. In general, the
    'publishTemplatizedAction function was made to work with small static image sizes and binary strings
    Public Function feedPublishTemplatizedAction(ByVal Actor As String, _
                                                 ByVal TitleTemplate As String, _
                                                 ByVal BodyTemplate As String, _
                                                 ByRef FeedItems As FeedItem(), _
                                                 ByRef TargetIDs As String()) As Boolean
        Return feedPublishTemplatizedAction(Actor, TitleTemplate, BodyTemplate, _
                                            "", FeedItems, TargetIDs)
    End Function


    'Publish a tempatized action in the newsfeed of the user.
    'This function is identical to the description below but specified only the main
    'feed description and not the secondary description or the target IDs
    'When publishing an action, a template such as "Adam threw a pie at Heather." is created,
    'and an optional image and headline link is added to the action line. In general, the
    'publishTemplatizedAction function was made to work with small static image sizes and binary strings
    Public Function feedPublishTemplatizedAction(ByVal Actor As String, _
                                                 ByVal TitleTemplate As String, _
                                                 ByVal BodyTemplate As String, _
                                                 ByRef FeedItems As FeedItem()) As Boolean
        Return feedPublishTemplatizedAction(Actor, TitleTemplate, BodyTemplate, _
                                            "", FeedItems, Nothing)
    End Function


    'Publish a tempatized action in the newsfeed of the user.
    'This function is identical to the description below but specified only the main
    'feed description and not the secondary description or Feed Items
    'When publishing an action, a template such as "Adam threw a pie at Heather." is created,
    'and an optional image and headline link is added to the action line. In general, the
    'publishTemplatizedAction function was made to work with small static image sizes and binary strings
    'NOTE: When this function is called, the BodyGeneral is not specified so the function results
    '      in a longer story, but that story is not on the main feed page
    Public Function feedPublishTemplatizedAction(ByVal Actor As String, _
                                                 ByVal TitleTemplate As String, _
                                                 ByVal BodyTemplate As String, _
                                                 ByRef TargetIDs As String()) As Boolean
        Return feedPublishTemplatizedAction(Actor, TitleTemplate, BodyTemplate, _
                                            "", Nothing, TargetIDs)
    End Function
#End Region

#Region " Fql Api "

    'Run the supplied SQL query against the Facebook cloud and return the results
    'Because each SQL query differs so greatly, the results are always returned as
    'the raw XML. I tried parsing the XML into objects but couldn't find a way to
    'make it generic enough.
    Public Function fqlQuery(ByVal QueryString As String) As String
        ' Returns the raw reply XML. With exceptions off an error reply is returned as it came, so
        ' callers test it with IsFacebookError.
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("query", QueryString)

        Dim Response As String = callRemoteMethod("facebook.fql.query", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        Return Response
    End Function

#End Region

#Region " Events API "

    'Get all events of the logged in user
    'Returns the number of events returned
    Public Function eventsGet(ByRef Events As FacebookEvent()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' Uses the UID stored at login or restore, so this asks for the current user's events.
        Params.Add("uid", m_UID)

        Dim Response As String = callRemoteMethod("facebook.events.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim EventCount As Integer
        Try
            ' A parse failure gives 0 events rather than an exception, even with exceptions on.
            EventCount = ProcessEvents(Response, Events)
        Catch ex As Exception
            EventCount = 0
        End Try

        Return EventCount
    End Function

    'Get one events with the supplied EID
    'Returns false if an error occured
    Public Function eventsGet(ByVal EID As String, ByRef FBEvent As FacebookEvent) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("eids", EID)

        Dim Response As String = callRemoteMethod("facebook.events.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        'Load the events into an array
        Dim Events(0) As FacebookEvent
        Dim EventCount As Integer
        Try
            EventCount = ProcessEvents(Response, Events)
        Catch ex As Exception
            Return False
        End Try

        If EventCount = 1 Then  'If we got back a groups, return it
            FBEvent = Events(0)
        Else
            Return False
        End If

        Return True
    End Function

    'Get one events with the supplied EID
    'Returns the number of events returned
    Public Function eventsGet(ByRef EventIDs As String(), ByRef Events As FacebookEvent()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Temp As String = ""

        'Exit if the length of the event ID array is 0
        If EventIDs.Length = 0 Then
            Return Nothing
        End If

        'Join all the event IDs together in a comma seperated list
        Dim i As Integer
        ' Ids are joined with commas, so "1" and "2" give "1,2".
        For i = 0 To EventIDs.Length - 1
            If i > 0 Then
                Temp = Temp & ","
            End If
            Temp = Temp & EventIDs(i)
        Next

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("eids", Temp)

        Dim Response As String = callRemoteMethod("facebook.events.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim EventCount As Integer
        Try
            EventCount = ProcessEvents(Response, Events)
        Catch ex As Exception
            EventCount = 0
        End Try

        Return EventCount
    End Function

    'Get all events within the supplied bounds of the logged in user
    'Returns the number of events returned
    Public Function eventsGet(ByVal StartBound As Date, ByVal EndBound As DateTime, ByRef Events As FacebookEvent()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' Both bounds are sent as whole or fractional seconds since 1 Jan 1970 UTC.
        Params.Add("start_date", EncodeFacebookTimestamp(StartBound))
        Params.Add("end_date", EncodeFacebookTimestamp(EndBound))

        Dim Response As String = callRemoteMethod("facebook.events.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim EventCount As Integer
        Try
            EventCount = ProcessEvents(Response, Events)
        Catch ex As Exception
            EventCount = 0
        End Try

        Return EventCount
    End Function

    'Get all events of the logged in user with the specified RSVP status
    'Returns the number of events returned
    Public Function eventsGet(ByVal RSVPStatus As RSVPStatus, ByRef Events As FacebookEvent()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim RSVPStatusString As String = ""
        ' NotSpecified, or any value not listed, is sent as an empty rsvp_status.
        Select Case RSVPStatus
            Case RSVPStatus.Attending
                RSVPStatusString = "attending"
            Case RSVPStatus.Declined
                RSVPStatusString = "declined"
            Case RSVPStatus.NotReplied
                RSVPStatusString = "not_replied"
            Case RSVPStatus.Unsure
                RSVPStatusString = "unsure"
        End Select

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("rsvp_status", RSVPStatusString)

        Dim Response As String = callRemoteMethod("facebook.events.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim EventCount As Integer
        Try
            ' The requested status is stamped onto every returned event.
            EventCount = ProcessEvents(Response, Events, RSVPStatus)
        Catch ex As Exception
            EventCount = 0
        End Try

        Return EventCount
    End Function

    'Get the members of the event with the supplied eid, grouped by RSVP status
    'Returns the number of members returned
    Public Function eventsGetMembers(ByVal EventID As String, ByRef EventMembers As EventMembership()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("eid", EventID)

        Dim Response As String = callRemoteMethod("facebook.events.getMembers", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Assign the event IDs to temporary variables
        Dim Attending As String = GetXMLData(Response, "attending")
        Dim Unsure As String = GetXMLData(Response, "unsure")
        Dim Declined As String = GetXMLData(Response, "declined")
        Dim NotReplied As String = GetXMLData(Response, "not_replied")

        'Load the events into an array
        ReDim EventMembers(0)
        Dim i As Integer
        Dim MemberCount As Integer
        Dim UserID As String
        Dim TemporaryMember As EventMembership
        Dim TemporaryMemberUnsure As EventMembership
        Dim TemporaryMemberDeclined As EventMembership
        Dim TemporaryMemberNotReplied As EventMembership

        i = 0
        UserID = GetXMLData(Attending, "uid")
        Do Until UserID = ""
            TemporaryMember = New EventMembership
            TemporaryMember.UserID = UserID
            TemporaryMember.RSVPStatus = RSVPStatus.Attending
            i = i + 1
            ' Each next uid is found by skipping i closing tags inside the same block.
            UserID = GetXMLData(Attending, "uid", i)
            ReDim Preserve EventMembers(MemberCount)
            EventMembers(MemberCount) = TemporaryMember
            MemberCount = MemberCount + 1
        Loop

        i = 0
        UserID = GetXMLData(Unsure, "uid")
        Do Until UserID = ""
            TemporaryMemberUnsure = New EventMembership
            TemporaryMemberUnsure.UserID = UserID
            TemporaryMemberUnsure.RSVPStatus = RSVPStatus.Unsure
            i = i + 1
            UserID = GetXMLData(Unsure, "uid", i)
            ReDim Preserve EventMembers(MemberCount)
            EventMembers(MemberCount) = TemporaryMemberUnsure
            MemberCount = MemberCount + 1
        Loop

        i = 0
        UserID = GetXMLData(Declined, "uid")
        Do Until UserID = ""
            TemporaryMemberDeclined = New EventMembership
            TemporaryMemberDeclined.UserID = UserID
            TemporaryMemberDeclined.RSVPStatus = RSVPStatus.Declined
            i = i + 1
            UserID = GetXMLData(Declined, "uid", i)
            ReDim Preserve EventMembers(MemberCount)
            EventMembers(MemberCount) = TemporaryMemberDeclined
            MemberCount = MemberCount + 1
        Loop

        i = 0
        UserID = GetXMLData(NotReplied, "uid")
        Do Until UserID = ""
            TemporaryMemberNotReplied = New EventMembership
            TemporaryMemberNotReplied.UserID = UserID
            TemporaryMemberNotReplied.RSVPStatus = RSVPStatus.NotReplied
            i = i + 1
            UserID = GetXMLData(NotReplied, "uid", i)
            ReDim Preserve EventMembers(MemberCount)
            EventMembers(MemberCount) = TemporaryMemberNotReplied
            MemberCount = MemberCount + 1
        Loop

        Return MemberCount
    End Function

#End Region

#Region " Friends API "

    'Get a list of the logged in user's friends
    'Returns the number of profiles returned
    Public Function friendsGet(ByRef FriendsList As String()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Response As String = callRemoteMethod("facebook.friends.get")

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        ' With no friends the array still holds one empty string, so rely on the returned count.
        ReDim FriendsList(0)
        Dim Count As Integer
        Dim ParsedID As String = GetXMLData(Response, "uid")

        While ParsedID <> ""
            ReDim Preserve FriendsList(Count)
            FriendsList(Count) = ParsedID

            Count = Count + 1
            ' The next uid is found by skipping Count closing tags from the start of the reply.
            ParsedID = GetXMLData(Response, "uid", Count)
        End While

        Return Count
    End Function

    'Get a list of the logged in user's friends
    'Returns the number of profiles returned
    Public Function friendsGetAppUsers(ByRef FriendsList As String()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Response As String = callRemoteMethod("facebook.friends.getAppUsers")

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        ' With no app users the array still holds one empty string, so rely on the returned count.
        ReDim FriendsList(0)
        Dim Count As Integer
        Dim ParsedID As String = GetXMLData(Response, "uid")

        While ParsedID <> ""
            ReDim Preserve FriendsList(Count)
            FriendsList(Count) = ParsedID

            Count = Count + 1
            ParsedID = GetXMLData(Response, "uid", Count)
        End While

        Return Count
    End Function

    'Check if two supplied users are friends on Facebook
    'Returns false for all error conditions
    Public Function friendsAreFriends(ByVal UserID1 As String, ByVal UserID2 As String) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Call the other areFriends function so I'm not duplicating code
        Dim UserList1(0) As String
        Dim UserList2(0) As String
        Dim UserRelations(0) As FriendRelation
        UserList1(0) = UserID1
        UserList2(0) = UserID2

        ' The list overload is sent one pair, so only the first relation is read.
        If friendsAreFriends(UserList1, UserList2, UserRelations) > 0 Then
            If UserRelations(0).AreFriends Then
                Return True
            End If
        End If

        Return False
    End Function

    'Check if two supplied users are friends on Facebook
    'Returns the number of user pairs processed
    Public Function friendsAreFriends(ByRef UserList1 As String(), _
                                      ByRef UserList2 As String(), _
                                      ByRef UserRelations As FriendRelation()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        ' Both lists must be the same length, or 0 is returned without a request. Pairs are
        ' matched by position: uids1 "1,2" with uids2 "3,4" asks about 1 and 3, then 2 and 4.
        If UserList1.Length <> UserList2.Length Then
            Return Nothing
        End If

        'Compile the two lists of users
        Dim Temp1 As String = ""
        Dim Temp2 As String = ""
        Dim i As Integer

        For i = 0 To UserList1.Length - 1
            If i > 0 Then
                Temp1 = Temp1 & ","
            End If
            Temp1 = Temp1 & UserList1(i)
        Next

        For i = 0 To UserList2.Length - 1
            If i > 0 Then
                Temp2 = Temp2 & ","
            End If
            Temp2 = Temp2 & UserList2(i)
        Next

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("uids1", Temp1)
        Params.Add("uids2", Temp2)

        Dim Response As String = callRemoteMethod("facebook.friends.areFriends", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        ReDim UserRelations(0)
        Dim Count As Integer
        Dim ParsedString As String = GetXMLData(Response, "friend_info")

        Do While ParsedString <> ""
            'Add a null value to the end of the array
            ReDim Preserve UserRelations(Count)

            'Record all the values to the array
            UserRelations(Count).UserID1 = GetXMLData(ParsedString, "uid1")
            UserRelations(Count).UserID2 = GetXMLData(ParsedString, "uid2")

            ' The service gives "1" for friends. Any other value leaves AreFriends False, the
            ' value every new slot starts with.
            If GetXMLData(ParsedString, "are_friends") = "1" Then
                UserRelations(Count).AreFriends = True
            End If

            Count = Count + 1
            ParsedString = GetXMLData(Response, "friend_info", Count)
        Loop

        'Return the count
        Return Count
    End Function

#End Region

#Region " Profile API "

    'Set the current user's profile's FBML
    Public Function profileSetFBML(ByVal FBML As String) As Boolean
        Return profileSetFBML("", FBML, "", "")
    End Function

    'Set the current user's profile's FBML and Profile Actions
    Public Function profileSetFBML(ByVal FBML As String, ByVal ProfileActionsFBML As String) As Boolean
        Return profileSetFBML("", FBML, ProfileActionsFBML, "")
    End Function

    'Set the current user's profile's Mobile FBML
    Public Function profileSetMobileFBML(ByVal MobileFBML As String) As Boolean
        Return profileSetFBML("", "", "", MobileFBML)
    End Function

    'Set the supplied user's profile's Mobile FBML
    Public Function profileSetMobileFBML(ByVal UserID As String, ByVal MobileFBML As String) As Boolean
        Return profileSetFBML(UserID, "", "", MobileFBML)
    End Function

    'Set the supplied user's profile's FBML, profile actions FBML, and mobile FBML
    Public Function profileSetFBML(ByVal UserID As String, _
                                   ByVal ProfileFBML As String, _
                                   ByVal ProfileActionsFBML As String, _
                                   ByVal MobileFBML As String) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' Only non-empty parts are sent. An empty UserID leaves uid out, which the overloads above
        ' use for the current user.
        If UserID <> "" Then Params.Add("uid", UserID)
        If ProfileFBML <> "" Then Params.Add("profile", ProfileFBML)
        If ProfileActionsFBML <> "" Then Params.Add("profile_action", ProfileActionsFBML)
        If MobileFBML <> "" Then Params.Add("mobile_fbml", MobileFBML)

        Dim Response As String = callRemoteMethod("facebook.profile.setFBML", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        ' True only when the reply element holds "1".
        If GetXMLData(Response, "profile_setFBML_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Get the current user's profile's FBML
    Public Function profileGetFBML() As String
        Return profileGetFBML("")
    End Function

    'Get the supplied user's profile's FBML
    Public Function profileGetFBML(ByVal UserID As String) As String
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return 0

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        If UserID <> "" Then Params.Add("uid", UserID)

        Dim Response As String = callRemoteMethod("facebook.profile.getFBML", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return ""
        End If

        'Retrieve the FBML portion of the response
        Dim ProfileFBML As String
        Try
            ProfileFBML = GetXMLData(Response, "profile_getFBML_response")
        Catch ex As Exception
            ProfileFBML = ""
        End Try

        Return ProfileFBML
    End Function

#End Region

#Region " Group API "

    'Get information about all groups that the currently logged in user belongs to
    Public Function groupsGet(ByRef Groups As FacebookGroup()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' Uses the stored UID, so this lists the current user's groups.
        Params.Add("uid", m_UID)

        Dim Response As String = callRemoteMethod("facebook.groups.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the groups into an array
        Dim GroupCount As Integer
        Try
            ' A parse failure gives 0 groups rather than an exception.
            GroupCount = ProcessGroups(Response, Groups)
        Catch ex As Exception
            GroupCount = 0
        End Try

        Return GroupCount
    End Function

    'Get information about all groups that a specified user belongs to
    Public Function groupsGet(ByVal UserID As String, ByRef Groups As FacebookGroup()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("uid", UserID)

        Dim Response As String = callRemoteMethod("facebook.groups.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the groups into an array
        Dim GroupCount As Integer
        Try
            GroupCount = ProcessGroups(Response, Groups)
        Catch ex As Exception
            GroupCount = 0
        End Try

        Return GroupCount
    End Function

    'Get information about the specified group
    'Returns false if an error occured
    Public Function groupsGet(ByVal GroupID As String, ByRef Group As FacebookGroup) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' A single id is sent through the same gids list parameter that the array overload uses.
        Params.Add("gids", GroupID)

        Dim Response As String = callRemoteMethod("facebook.groups.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        'Load the groups into an array
        Dim Groups(0) As FacebookGroup
        Dim GroupCount As Integer
        Try
            GroupCount = ProcessGroups(Response, Groups)
        Catch ex As Exception
            Return False
        End Try

        ' True only when exactly one group is parsed; otherwise Group is left unchanged.
        If GroupCount = 1 Then  'If we got back a groups, return it
            Group = Groups(0)
        Else
            Return False
        End If

        Return True
    End Function

    'Get information about the specified groups
    'Returns the number of groups returned
    Public Function groupsGet(ByVal GroupIDs As String(), ByRef Groups As FacebookGroup()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Temp As String = ""

        'Join all the group IDs together in a comma seperated list
        Dim i As Integer
        For i = 0 To GroupIDs.Length - 1
            If i > 0 Then
                Temp = Temp & ","
            End If
            ' Ids are joined with commas, so "1" and "2" give "1,2".
            Temp = Temp & GroupIDs(i)
        Next

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("gids", Temp)

        Dim Response As String = callRemoteMethod("facebook.groups.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the groups into an array
        Dim GroupCount As Integer
        Try
            GroupCount = ProcessGroups(Response, Groups)
        Catch ex As Exception
            GroupCount = 0
        End Try

        Return GroupCount
    End Function

    'Get the members of the group with the supplied GID, grouped by membership type
    'Returns the number of members returned
    Public Function groupGetMembers(ByVal GroupID As String, ByRef GroupMembers As GroupMembership()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("gid", GroupID)

        Dim Response As String = callRemoteMethod("facebook.group.getMembers", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Assign the membership to temporary variables
        Dim Members As String = GetXMLData(Response, "members")
        Dim Admins As String = GetXMLData(Response, "admins")
        Dim Officers As String = GetXMLData(Response, "officers")
        Dim NotReplied As String = GetXMLData(Response, "not_replied")

        'Load the members of the group into an array
        ReDim GroupMembers(0)
        Dim i As Integer
        Dim MemberCount As Integer
        Dim UserID As String
        Dim TemporaryMember As GroupMembership
        Dim TemporaryMemberOfficer As GroupMembership
        Dim TemporaryMemberAdmin As GroupMembership
        Dim TemporaryMemberNotReplied As GroupMembership

        i = 0
        UserID = GetXMLData(Members, "uid")
        Do Until UserID = ""
            TemporaryMember = New GroupMembership
            TemporaryMember.UserID = UserID
            TemporaryMember.MembershipType = MembershipType.Member
            i = i + 1
            ' Each next uid is found by skipping i closing tags inside the same block.
            UserID = GetXMLData(Members, "uid", i)
            ReDim Preserve GroupMembers(MemberCount)
            GroupMembers(MemberCount) = TemporaryMember
            MemberCount = MemberCount + 1
        Loop

        i = 0
        UserID = GetXMLData(Officers, "uid")
        Do Until UserID = ""
            TemporaryMemberOfficer = New GroupMembership
            TemporaryMemberOfficer.UserID = UserID
            TemporaryMemberOfficer.MembershipType = MembershipType.Officer
            i = i + 1
            UserID = GetXMLData(Officers, "uid", i)
            ReDim Preserve GroupMembers(MemberCount)
            GroupMembers(MemberCount) = TemporaryMemberOfficer
            MemberCount = MemberCount + 1
        Loop

        i = 0
        UserID = GetXMLData(Admins, "uid")
        Do Until UserID = ""
            TemporaryMemberAdmin = New GroupMembership
            TemporaryMemberAdmin.UserID = UserID
            TemporaryMemberAdmin.MembershipType = MembershipType.Admin
            i = i + 1
            UserID = GetXMLData(Admins, "uid", i)
            ReDim Preserve GroupMembers(MemberCount)
            GroupMembers(MemberCount) = TemporaryMemberAdmin
            MemberCount = MemberCount + 1
        Loop

        i = 0
        UserID = GetXMLData(NotReplied, "uid")
        Do Until UserID = ""
            TemporaryMemberNotReplied = New GroupMembership
            TemporaryMemberNotReplied.UserID = UserID
            TemporaryMemberNotReplied.MembershipType = MembershipType.NotReplied
            i = i + 1
            UserID = GetXMLData(NotReplied, "uid", i)
            ReDim Preserve GroupMembers(MemberCount)
            GroupMembers(MemberCount) = TemporaryMemberNotReplied
            MemberCount = MemberCount + 1
        Loop

        Return MemberCount
    End Function

#End Region

#Region " Notifications API "

    'Get notifications for the currently logged in user
    Public Function notificationsGet(ByRef Statistics As Statistics) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        ' Statistics is replaced before the request, so after an error the caller holds an empty
        ' Statistics rather than its old values.
        Statistics = New Statistics

        Dim Response As String = callRemoteMethod("facebook.notifications.get")

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        Dim Temp As String

        'Pull out the message counts
        Dim Count As Integer

        'Parse the message information
        Dim Messages As String = GetXMLData(Response, "messages")
        If Messages <> "" Then
            Dim MessageCount As String = GetXMLData(Messages, "unread")
            Dim RawDateTime As String = GetXMLData(Messages, "most_recent")

            Statistics.UnreadMessages = MessageCount
            Statistics.LastMessageTime = DecodeFacebookTimestamp(RawDateTime)
        End If

        'Parse the poke information
        Dim Pokes As String = GetXMLData(Response, "pokes")
        If Pokes <> "" Then
            Dim PokeCount As String = GetXMLData(Pokes, "unread")
            Dim PokeTime As String = GetXMLData(Pokes, "most_recent")

            Statistics.UnreadPokes = PokeCount
            Statistics.LastPokeTime = DecodeFacebookTimestamp(PokeTime)
        End If

        'Parse the share information
        Dim Shares As String = GetXMLData(Response, "shares")
        If Shares <> "" Then
            Statistics.UnreadShares = GetXMLData(Shares, "unread")
            Statistics.LastShareTime = DecodeFacebookTimestamp(GetXMLData(Shares, "most_recent"))
        End If

        'Parse the friend request information
        Count = 0
        Temp = GetXMLData(Response, "friend_requests")
        ReDim Statistics.FriendRequests(0)
        Temp = GetXMLData(Response, "uid")
        Do Until Temp = ""
            ReDim Preserve Statistics.FriendRequests(Count)
            Statistics.FriendRequests(Count) = Temp
            Count = Count + 1
            Temp = GetXMLData(Response, "uid", Count)
        Loop

        'Parse the group invite information
        Count = 0
        Temp = GetXMLData(Response, "group_invites")
        ReDim Statistics.GroupInvites(0)
        Temp = GetXMLData(Response, "gid")
        Do Until Temp = ""
            ReDim Preserve Statistics.GroupInvites(Count)
            Statistics.GroupInvites(Count) = Temp
            Count = Count + 1
            Temp = GetXMLData(Response, "gid", Count)
        Loop

        'Parse the event invite information
        Count = 0
        Temp = GetXMLData(Response, "event_invites")
        ReDim Statistics.EventInvites(0)
        Temp = GetXMLData(Response, "eid")
        Do Until Temp = ""
            ReDim Preserve Statistics.EventInvites(Count)
            Statistics.EventInvites(Count) = Temp
            Count = Count + 1
            Temp = GetXMLData(Response, "eid", Count)
        Loop

        Return True
    End Function

    'Send the supplied notification to the specified users
    'ReceivedID will contain the IDs of users that the notification was sent to
    'Returns the number of people the notification was sent to
    Public Function notificationsSend(ByVal RecipientIDs As String(), _
                                      ByVal Notification As String, _
                                      ByRef ReceivedIDs As String()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Response As String
        Dim RecipientList As String = ""

        If Not RecipientIDs Is Nothing Then
            Dim i As Integer

            For i = 0 To RecipientIDs.Length - 1
                ' Empty ids are dropped, and the rest are joined with a trailing comma that the
                ' next step removes. "1", "" and "3" give "1,3".
                If RecipientIDs(i) <> "" Then RecipientList = RecipientList & _
                    RecipientIDs(i) & ","
            Next

            ' A list with any id holds at least the id and its comma, two characters, so this
            ' removes the final comma whenever there is an id.
            If Len(RecipientList) > 1 Then
                RecipientList = Mid(RecipientList, 1, Len(RecipientList) - 1)
            End If
        End If

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("to_ids", RecipientList)
        Params.Add("notification", Notification)

        Response = callRemoteMethod("facebook.notifications.send", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ' With exceptions off there is no early return here, and the reply text is still
            ' parsed below.
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        'Parse the XML response into a string array of the uids that received the event
        Dim ReceivedList As String = GetXMLData(Response, "notifications_send_response") & ","
        ' A comma is appended to the reply so the loop below also cuts out the last id. "5,6"
        ' becomes "5,6,", which yields "5" and "6" and a count of 2.
        Dim Count As Integer
        Dim ParsedID As String

        ' The array is kept longer than the number of ids, so callers must use the returned count
        ' rather than its length.
        ReDim ReceivedIDs(1)
        Do While (InStr(ReceivedList, ",") <> 0) And (ReceivedList <> ",")
            ParsedID = Mid(ReceivedList, 1, InStr(ReceivedList, ",") - 1)
            ReceivedList = Mid(ReceivedList, InStr(ReceivedList, ",") + 1)
            ReDim Preserve ReceivedIDs(Count + 1)
            Count = Count + 1
            ReceivedIDs((Count - 1)) = ParsedID
        Loop

        Return Count
    End Function

    'Send the supplied email to the specified users
    'You can either specify the Markup (FBML) for the text of the email, or the plain body text.
    'In accordance with Facebook docs, if you specify both the body will parse using the FBML version
    '(not the plain text).
    'ReceivedID will contain the IDs of users that the email was sent to
    'Returns the number of people the email was sent to
    Public Function notificationsSendEMail(ByVal RecipientIDs As String(), _
                                           ByVal Subject As String, _
                                           ByVal BodyText As String, _
                                           ByVal BodyFBML As String, _
                                           ByRef ReceivedIDs As String()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'At most 100 recipients can be during one are function
        If Not RecipientIDs Is Nothing AndAlso RecipientIDs.Length > 100 Then
            ' More than 100 recipients returns 0 without a request.
            Return Nothing
        End If

        'Make sure that either the body or html text was specified
        If BodyText = "" And BodyFBML = "" Then
            ' At least one of the two bodies is required; with neither, 0 is returned without a
            ' request.
            Return Nothing
        End If

        Dim Response As String
        Dim RecipientList As String = ""

        If Not RecipientIDs Is Nothing Then
            Dim i As Integer

            For i = 0 To RecipientIDs.Length - 1
                If RecipientIDs(i) <> "" Then RecipientList = RecipientList & _
                    RecipientIDs(i) & ","
            Next

            If Len(RecipientList) > 1 Then
                RecipientList = Mid(RecipientList, 1, Len(RecipientList) - 1)
            End If
        End If


        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("recipients", RecipientList)
        Params.Add("Subject", Subject)

        ' When both bodies are given, both are sent.
        If BodyText <> "" Then
            Params.Add("body", BodyText)
        End If

        If BodyFBML <> "" Then
            Params.Add("fbml", BodyFBML)
        End If

        Response = callRemoteMethod("facebook.notifications.sendEmail", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
        End If

        'Parse the XML response into a string array of the uids that received the event
        Dim ReceivedList As String = GetXMLData(Response, "notifications_sendEmail_response") & ","
        ' The reply is split on commas in the same way as in notificationsSend.
        Dim Count As Integer
        Dim ParsedID As String

        ' As in notificationsSend, the array ends up longer than the number of ids, so use the
        ' returned count.
        ReDim ReceivedIDs(1)
        Do While (InStr(ReceivedList, ",") <> 0) And (ReceivedList <> ",")
            ParsedID = Mid(ReceivedList, 1, InStr(ReceivedList, ",") - 1)
            ReceivedList = Mid(ReceivedList, InStr(ReceivedList, ",") + 1)
            ReDim Preserve ReceivedIDs(Count + 1)
            Count = Count + 1
            ReceivedIDs((Count - 1)) = ParsedID
        Loop

        Return Count
    End Function

#End Region

#Region " Photos API "

    'Get a list of photo albums belonging to the specified user
    Public Function photosGetAlbums(ByVal UserID As String, ByRef Albums As PhotoAlbum()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("uid", UserID)

        Dim Response As String = callRemoteMethod("facebook.photos.getAlbums", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim AlbumCount As Integer
        ' With no albums the array still holds one default PhotoAlbum, so rely on the returned
        ' count.
        ReDim Albums(0)

        'Parse the XML list of photo albums into the albums array
        Dim Photos As String = GetXMLData(Response, "album")

        Do Until Photos = ""
            ReDim Preserve Albums(AlbumCount)
            Albums(AlbumCount) = New PhotoAlbum()
            Albums(AlbumCount).AlbumID = GetXMLData(Photos, "aid")
            Albums(AlbumCount).CoverPhotoID = GetXMLData(Photos, "cover_pid")
            Albums(AlbumCount).Name = GetXMLData(Photos, "name")
            Albums(AlbumCount).Modified = DecodeFacebookTimestamp(GetXMLData(Photos, "modified"))
            Albums(AlbumCount).Location = GetXMLData(Photos, "location")
            Albums(AlbumCount).Description = GetXMLData(Photos, "description")
            Albums(AlbumCount).Created = DecodeFacebookTimestamp(GetXMLData(Photos, "created"))
            Albums(AlbumCount).Size = GetXMLData(Photos, "size")

            AlbumCount = AlbumCount + 1
            ' The next album is found by skipping AlbumCount closing tags from the start of the
            ' reply.
            Photos = GetXMLData(Response, "album", AlbumCount)
        Loop

        Return AlbumCount
    End Function

    'Creates a new photo album owned by the user
    'Returns false if an error occured
    Public Function photosCreateAlbum(ByVal Name As String, _
                                      ByRef Album As PhotoAlbum) As Boolean
        Return photosCreateAlbum(Name, "", "", Album)
    End Function

    'Creates a new photo album owned by the user
    'Returns false if an error occured
    Public Function photosCreateAlbum(ByVal Name As String, _
                                      ByVal Location As String, _
                                      ByRef Album As PhotoAlbum) As Boolean
        Return photosCreateAlbum(Name, Location, "", Album)
    End Function

    'Creates a new photo album owned by the user
    'Returns false if an error occured
    Public Function photosCreateAlbum(ByVal Name As String, _
                                      ByVal Location As String, _
                                      ByVal Description As String, _
                                      ByRef Album As PhotoAlbum) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' An empty name, location or description is left out of the request rather than sent
        ' blank.
        If Name <> "" Then Params.Add("name", Name)
        If Location <> "" Then Params.Add("location", Location)
        If Description <> "" Then Params.Add("description", Description)

        Dim Response As String = callRemoteMethod("facebook.photos.createAlbum", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        'Parse the XML list of photo albums into the albums array
        Dim Photos As String = GetXMLData(Response, "photos_createAlbum_response")
        If Photos <> "" Then
            Album = New PhotoAlbum()
            Album.AlbumID = GetXMLData(Photos, "aid")
            Album.CoverPhotoID = GetXMLData(Photos, "cover_pid")
            Album.Name = GetXMLData(Photos, "name")
            Album.Modified = DecodeFacebookTimestamp(GetXMLData(Photos, "modified"))
            Album.Location = GetXMLData(Photos, "location")
            Album.Description = GetXMLData(Photos, "description")
            Album.Created = DecodeFacebookTimestamp(GetXMLData(Photos, "created"))
            Album.Size = GetXMLData(Photos, "size")

            Return True
        End If

        ' Also False when the reply holds no photos_createAlbum_response element.
        Return False
    End Function

    'Returns a list of photos belonging to the specified user
    Public Function photosGet(ByVal UserID As String, ByRef Photos As Photo()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("subj_id", UserID)

        Dim Response As String = callRemoteMethod("facebook.photos.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim PhotoCount As Integer
        ' With no photos the array still holds one default Photo, so rely on the returned count.
        ReDim Photos(0)

        'Parse the XML list of photos into the albums array
        Dim PhotoBlock As String = GetXMLData(Response, "photo")

        Do Until PhotoBlock = ""
            ReDim Preserve Photos(PhotoCount)
            Photos(PhotoCount) = New Photo()
            Photos(PhotoCount).PhotoID = GetXMLData(PhotoBlock, "pid")
            Photos(PhotoCount).AlbumID = GetXMLData(PhotoBlock, "aid")
            Photos(PhotoCount).Owner = GetXMLData(PhotoBlock, "owner")
            ' GetXMLData leaves entities encoded, so &amp; in the URLs is turned back into &.
            ' Other entities are left as sent.
            Photos(PhotoCount).Link = Replace(GetXMLData(PhotoBlock, "link"), "&amp;", "&")
            Photos(PhotoCount).Created = DecodeFacebookTimestamp(GetXMLData(PhotoBlock, "created"))
            Photos(PhotoCount).Caption = GetXMLData(PhotoBlock, "caption")
            Photos(PhotoCount).SmallSource = Replace(GetXMLData(PhotoBlock, "src_small"), "&amp;", "&")
            Photos(PhotoCount).MediumSource = Replace(GetXMLData(PhotoBlock, "src"), "&amp;", "&")
            Photos(PhotoCount).LargeSource = Replace(GetXMLData(PhotoBlock, "src_big"), "&amp;", "&")

            PhotoCount = PhotoCount + 1
            PhotoBlock = GetXMLData(Response, "photo", PhotoCount)
        Loop

        Return PhotoCount
    End Function

    'Returns a list of photos belonging to the specified album
    Public Function photosGet(ByVal AlbumIDs As String(), ByVal subj_id As String, ByRef Photos As Photo()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Temp As String

        Dim fql_query As String
        ' The query is built as text. Album ids "10" and "11" with subject "7" give "SELECT ...
        ' FROM photo WHERE (aid=10 or aid=11) OR pid IN (Select pid FROM photo_tag WHERE
        ' subject=7)".
        fql_query = "SELECT pid, aid, owner, src, src_big, src_small, link, caption, created" & _
            " FROM photo WHERE ("
        Dim FirstAlbum As Boolean
        FirstAlbum = True
        For Each Temp In AlbumIDs
            ' Ids go into the query unquoted, so each must consist only of letters, digits, "_"
            ' and "-". Any other id ends the method with 0 before a request is made.
            If Temp IsNot Nothing AndAlso Not Regex.IsMatch(Temp, "^[0-9A-Za-z_-]+$") Then Return 0
            If FirstAlbum = False Then
                fql_query = fql_query + " or "
            End If
            fql_query = fql_query + "aid=" + Temp
            FirstAlbum = False

        Next
        fql_query = fql_query + ") "

        If Not subj_id Is Nothing Then
            ' The subject id follows the same rule as the album ids and is also placed in the
            ' query unquoted.
            If Not Regex.IsMatch(subj_id, "^[0-9A-Za-z_-]+$") Then Return 0
            fql_query = fql_query + "OR pid IN (Select pid FROM photo_tag WHERE subject=" + _
                subj_id + ")"
        End If

        ' fqlQuery returns error replies as text when exceptions are off, so they are checked
        ' again here.
        Dim Response As String = fqlQuery(fql_query)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim PhotoCount As Integer
        ReDim Photos(0)

        'Parse the XML list of photos into the albums array
        Dim PhotoBlock As String = GetXMLData(Response, "photo")

        Do Until PhotoBlock = ""
            ReDim Preserve Photos(PhotoCount)
            Photos(PhotoCount) = New Photo()
            Photos(PhotoCount).PhotoID = GetXMLData(PhotoBlock, "pid")
            Photos(PhotoCount).AlbumID = GetXMLData(PhotoBlock, "aid")
            Photos(PhotoCount).Owner = GetXMLData(PhotoBlock, "owner")
            Photos(PhotoCount).Link = Replace(GetXMLData(PhotoBlock, "link"), "&amp;", "&")
            Photos(PhotoCount).Created = DecodeFacebookTimestamp(GetXMLData(PhotoBlock, "created"))
            Photos(PhotoCount).Caption = GetXMLData(PhotoBlock, "caption")
            Photos(PhotoCount).SmallSource = Replace(GetXMLData(PhotoBlock, "src_small"), "&amp;", "&")
            Photos(PhotoCount).MediumSource = Replace(GetXMLData(PhotoBlock, "src"), "&amp;", "&")
            Photos(PhotoCount).LargeSource = Replace(GetXMLData(PhotoBlock, "src_big"), "&amp;", "&")

            PhotoCount = PhotoCount + 1
            PhotoBlock = GetXMLData(Response, "photo", PhotoCount)
        Loop

        Return PhotoCount
    End Function

    'Returns a list of photos belonging to the specified album
    Public Function photosGet(ByVal AlbumID As String, ByVal PhotoIDs As String(), ByRef Photos As Photo()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("aid", AlbumID)

        Dim Temp As String = ""
        Dim Response As String

        'Compile the list of photos
        If Not PhotoIDs Is Nothing Then
            Dim i As Integer
            For i = 0 To PhotoIDs.Length - 1
                If i > 0 Then
                    Temp = Temp & ","
                End If
                Temp = Temp & PhotoIDs(i)
            Next

            ' pids is sent only when an id array is given; without one, the request names the
            ' album alone.
            Params.Add("pids", Temp)
        End If

        Response = callRemoteMethod("facebook.photos.get", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the events into an array
        Dim PhotoCount As Integer
        ' As in the other photo lists, no photos leaves one default Photo in the array; use the
        ' count.
        ReDim Photos(0)

        'Parse the XML list of photos into the albums array
        Dim PhotoBlock As String = GetXMLData(Response, "photo")

        Do Until PhotoBlock = ""
            ReDim Preserve Photos(PhotoCount)
            Photos(PhotoCount) = New Photo()
            Photos(PhotoCount).PhotoID = GetXMLData(PhotoBlock, "pid")
            Photos(PhotoCount).AlbumID = GetXMLData(PhotoBlock, "aid")
            Photos(PhotoCount).Owner = GetXMLData(PhotoBlock, "owner")
            Photos(PhotoCount).Link = Replace(GetXMLData(PhotoBlock, "link"), "&amp;", "&")
            Photos(PhotoCount).Created = DecodeFacebookTimestamp(GetXMLData(PhotoBlock, "created"))
            Photos(PhotoCount).Caption = GetXMLData(PhotoBlock, "caption")
            Photos(PhotoCount).SmallSource = Replace(GetXMLData(PhotoBlock, "src_small"), "&amp;", "&")
            Photos(PhotoCount).MediumSource = Replace(GetXMLData(PhotoBlock, "src"), "&amp;", "&")
            Photos(PhotoCount).LargeSource = Replace(GetXMLData(PhotoBlock, "src_big"), "&amp;", "&")

            PhotoCount = PhotoCount + 1
            PhotoBlock = GetXMLData(Response, "photo", PhotoCount)
        Loop

        Return PhotoCount
    End Function

    'Returns the tags of the specified photo
    Public Function photosGetTags(ByVal PhotoID As String, ByRef Tags As PhotoTag()) As Integer
        ' Wraps the single id in a one-element array for the list overload.
        Return photosGetTags(New String() {PhotoID}, Tags)
    End Function

    'Returns the tags of the specified photos
    Public Function photosGetTags(ByVal PhotoIDs As String(), ByRef Tags As PhotoTag()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("pids", Join(PhotoIDs, ","))

        Dim Response As String = callRemoteMethod("facebook.photos.getTags", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the tags into an array
        Dim TagCount As Integer
        ReDim Tags(0)

        'Parse the XML list of tags into the tags array
        Dim TagBlock As String = GetXMLData(Response, "photo_tag")

        Do Until TagBlock = ""
            ReDim Preserve Tags(TagCount)
            Tags(TagCount) = New PhotoTag()
            Tags(TagCount).PhotoID = GetXMLData(TagBlock, "pid")
            ' A free tag has no subject, so its text stands for the user.
            Tags(TagCount).User = GetXMLData(TagBlock, "subject")
            If Tags(TagCount).User = "" Then
                Tags(TagCount).User = GetXMLData(TagBlock, "text")
            End If
            Tags(TagCount).Position = New Point(Val(GetXMLData(TagBlock, "xcoord")), Val(GetXMLData(TagBlock, "ycoord")))

            TagCount = TagCount + 1
            TagBlock = GetXMLData(Response, "photo_tag", TagCount)
        Loop

        Return TagCount
    End Function


    'Add a tag to a photograph
    Public Function photosAddTag(ByRef Tag As PhotoTag) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection

        ' Returns False before any request when the photo id or the user is empty.
        If Tag.PhotoID = "" Or Tag.User = "" Then Return Nothing

        Params.Add("pid", Tag.PhotoID)
        Try
            ' A user value that converts to a number is sent as tag_uid, and anything else as free
            ' tag_text: "12345" gives tag_uid, "beach" gives tag_text.
            Params.Add("tag_uid", CLng(Tag.User))
        Catch ex As Exception
            Params.Add("tag_text", Tag.User)
        End Try

        ' Position is sent as the Point's raw X and Y.
        Params.Add("x", Tag.Position.X)
        Params.Add("y", Tag.Position.Y)

        Dim Response As String = callRemoteMethod("facebook.photos.addTag", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        If GetXMLData(Response, "photos_addTag_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Retrieve the photo information from an uploaded photo.
    'The photo is resized to a maximum height or width of 604.
    'Returns true if the photo was uploaded
    Public Function photosUpload(ByRef OriginalPhoto As Bitmap, _
                                 ByRef PhotoInformation As Photo) As Boolean
        ' The overloads without an album id leave aid out of the request.
        Return photosUpload("", "", OriginalPhoto, True, PhotoInformation)
    End Function

    'Upload the supplied image, setting the caption to the supplied text
    'The photo is resized to a maximum height or width of 604.
    'Returns true if the photo was uploaded
    Public Function photosUpload(ByVal Caption As String, _
                                 ByRef OriginalPhoto As Bitmap, _
                                 ByRef PhotoInformation As Photo) As Boolean
        Return photosUpload("", Caption, OriginalPhoto, True, PhotoInformation)
    End Function

    'Upload the supplied image to a specified album with a specific caption
    'The photo is resized to a maximum height or width of 604.
    'Returns true if the photo was uploaded
    Public Function photosUpload(ByVal AlbumID As String, _
                                 ByVal Caption As String, _
                                 ByRef OriginalPhoto As Bitmap, _
                                 ByRef PhotoInformation As Photo) As Boolean
        Return photosUpload(AlbumID, Caption, OriginalPhoto, True, PhotoInformation)
    End Function

    'Upload the supplied image to a specified album with a specific caption
    'The SSL flag lets you specify if the upload goes over SSL
    'The photo is resized to a maximum height or width of 604.
    'Returns true if the photo was uploaded
    Public Function photosUpload(ByVal AlbumID As String, _
                                 ByVal Caption As String, _
                                 ByRef OriginalPhoto As Bitmap, _
                                 ByVal UseSSL As Boolean, _
                                 ByRef PhotoInformation As Photo) As Boolean
        ' Resizes the picture if needed, encodes it as JPEG and posts it as multipart form data
        ' with its own signature. The request is built here, not through callRemoteMethod, because
        ' the picture bytes cannot go into a url-encoded post.
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        Dim ImageStream As New MemoryStream

        ' Neither side may exceed 604 pixels, and the longer side sets the scale. 1208 × 906 gives
        ' 604 / 1208 = 0.5 and a 604 × 453 upload. A square of 1000 × 1000 takes the width branch
        ' and becomes 604 × 604.
        If OriginalPhoto.Height > 604 Or OriginalPhoto.Width > 604 Then
            Dim Percentage As Single = 0

            'Calculate the correct resize percentage
            If OriginalPhoto.Height > OriginalPhoto.Width Then
                Percentage = 604 / OriginalPhoto.Height
            Else
                Percentage = 604 / OriginalPhoto.Width
            End If

            'Create the new photo for upload
            Dim ResizedPhoto As New Bitmap(CInt(Percentage * OriginalPhoto.Width), _
                                           CInt(Percentage * OriginalPhoto.Height))

            'Create a graphics object from the new image
            Dim G As Graphics = Graphics.FromImage(ResizedPhoto)
            ' Drawing into the full target rectangle scales the whole picture. Both sides use the
            ' same factor, so the aspect ratio holds up to rounding.
            G.DrawImage(OriginalPhoto, _
                        New RectangleF(0, 0, ResizedPhoto.Width, ResizedPhoto.Height))

            'Load the resized photo into a stream
            ResizedPhoto.Save(ImageStream, ImageFormat.Jpeg)
            G.Dispose()
            ResizedPhoto.Dispose()
        Else
            ' Pictures within the limit keep their size and are only re-encoded as JPEG.
            OriginalPhoto.Save(ImageStream, ImageFormat.Jpeg)
        End If


        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Dim Sig As String
        If AlbumID <> "" Then
            Params.Add("aid", AlbumID)
        End If

        If Caption <> "" Then
            Params.Add("caption", Caption)
        End If

        ' This request does not pass through callRemoteMethod, so call_id is advanced here in the
        ' same way.
        m_RequestNumber = m_RequestNumber + (1 + CInt(Rnd() * 10))

        Params.Add("api_key", m_APIKey)
        Params.Add("method", "facebook.photos.upload")
        Params.Add("session_key", m_SessionKey)
        Params.Add("call_id", m_RequestNumber)
        Params.Add("v", "1.0")

        'Generate the signature, and do it without the photo data
        Try
            Sig = GenerateSignature(Params)
        Catch ex As Exception
            Return False
        End Try

        Params.Add("sig", Sig)

        'Create the raw MIME header 
        Dim ImageMimeData As String = ""
        Dim webClient As New WebClient()

        Dim i As Integer
        ' Each text field, "sig" included, becomes one multipart part. The part opens with the
        ' boundary line, names the field, and ends its value with CRLF.
        For i = 0 To Params.Count - 1
            ImageMimeData = ImageMimeData & "--PhotoUploadDataBoundary" & vbCrLf
            ImageMimeData = ImageMimeData & "Content-disposition: form-data; name=" & Chr(34) & Params.Keys(i) & Chr(34) & vbCrLf & vbCrLf
            ImageMimeData = ImageMimeData & Params(i) & vbCrLf
        Next

        ImageMimeData = ImageMimeData & "--PhotoUploadDataBoundary" & vbCrLf
        ' The file part carries a file name built from the current second and millisecond, and has
        ' no field name.
        ImageMimeData = ImageMimeData & "Content-disposition: form-data; filename=" & Chr(34) & "photodata" & Now.Second & Now.Millisecond & ".jpg" & Chr(34) & vbCrLf
        ImageMimeData = ImageMimeData & "Content-type: image/jpg" & vbCrLf & vbCrLf

        ' The boundary named here must match the "--PhotoUploadDataBoundary" lines in the body
        ' character for character.
        webClient.Headers.Add("Content-Type", "multipart/form-data; boundary=PhotoUploadDataBoundary")
        webClient.Headers.Add("MIME-Version", "1.0")

        'Combine the MIME header and the image into one bytestream
        Dim PostData() As Byte = Encoding.UTF8.GetBytes(ImageMimeData)
        Dim TotalLength As Integer = PostData.Length
        ' Makes room for the header bytes, the JPEG bytes and the 31-byte closing boundary, which
        ' is CRLF, "--PhotoUploadDataBoundary--" and CRLF.
        ReDim Preserve PostData(CInt(PostData.Length + ImageStream.Length + Len(vbCrLf & "--PhotoUploadDataBoundary--" & vbCrLf)))

        Dim BinReader As New BinaryReader(ImageStream)
        ' Save leaves the stream at its end, so without this rewind Read would copy nothing.
        BinReader.BaseStream.Position = 0
        BinReader.Read(PostData, TotalLength, CInt(ImageStream.Length))
        BinReader.BaseStream.Position = 0
        TotalLength = TotalLength + ImageStream.Length

        ' The closing boundary is written straight after the picture bytes, starting at
        ' TotalLength.
        System.Text.Encoding.ASCII.GetBytes(vbCrLf & "--PhotoUploadDataBoundary--" & vbCrLf, 0, Len(vbCrLf & "--PhotoUploadDataBoundary--" & vbCrLf), PostData, TotalLength)

        'Upload the data to Facebook
        Dim ResponseBytes() As Byte
        Try
            If UseSSL = False Then
                ' The overloads without an SSL flag pass True, so they upload over https.
                ResponseBytes = webClient.UploadData("http://" & ServerURL, "POST", PostData)
            Else
                ResponseBytes = webClient.UploadData("https://" & ServerURL, "POST", PostData)
            End If
        Catch ex As Exception
            ' A network or HTTP failure returns False without recording an error, so ErrorReturned
            ' stays False.
            Return False
        End Try

        Dim Response As String = Encoding.UTF8.GetString(ResponseBytes)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        ' True is returned for any reply that is not an error reply. If it holds no
        ' photos_upload_response, the photo fields stay empty.
        PhotoInformation = New Photo
        Dim Photo As String = GetXMLData(Response, "photos_upload_response")
        If Photo <> "" Then
            PhotoInformation.PhotoID = GetXMLData(Photo, "pid")
            PhotoInformation.AlbumID = GetXMLData(Photo, "aid")
            PhotoInformation.Owner = GetXMLData(Photo, "owner")
            PhotoInformation.Link = Replace(GetXMLData(Photo, "link"), "&amp;", "&")
            PhotoInformation.Created = DecodeFacebookTimestamp(GetXMLData(Photo, "created"))
            PhotoInformation.Caption = GetXMLData(Photo, "caption")
            PhotoInformation.SmallSource = Replace(GetXMLData(Photo, "src_small"), "&amp;", "&")
            PhotoInformation.MediumSource = Replace(GetXMLData(Photo, "src"), "&amp;", "&")
            PhotoInformation.LargeSource = Replace(GetXMLData(Photo, "src_big"), "&amp;", "&")
        End If

        Return True
    End Function

#End Region

#Region " Update API "

    'Given a list of Ids, determines the new UIDs of the users (mostly used to decode
    'the new forced come UIDs created when transitioning to the new UID scheme)
    Public Function updateDecodeIDs(ByRef OldIDList As String(), ByRef IDMappings As UpdateIDMapping()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create the list of IDs to look up
        Dim IDList As String = ""
        Dim i As Integer
        ' Ids are joined with commas. Each id_map element in the reply gives one old and new pair,
        ' in reply order.
        For i = 0 To OldIDList.Length - 1
            If i > 0 Then
                IDList = IDList & ","
            End If
            IDList = IDList & OldIDList(i)
        Next

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("ids", IDList)

        Dim Response As String = callRemoteMethod("facebook.update.decodeIDs", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        ReDim IDMappings(0)
        Dim Count As Integer
        Dim ParsedString As String = GetXMLData(Response, "id_map")

        Do While ParsedString <> ""
            'Add a null value to the end of the array
            ReDim Preserve IDMappings(Count)

            'Record all the values to the array
            IDMappings(Count).OldID = GetXMLData(ParsedString, "old_id")
            IDMappings(Count).NewID = GetXMLData(ParsedString, "new_id")

            Count = Count + 1
            ParsedString = GetXMLData(Response, "id_map", Count)
        Loop

        'Return the count
        Return Count
    End Function

#End Region

#Region " User API "

    'Get a detailed profile for the requested user with the specified identifier
    Public Function usersGetInfo(ByVal UserID As String, ByRef Profile As FacebookProfile) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Make a call to the multiple value version of this function
        Dim TempStringArray(0) As String
        Dim TempProfile(0) As FacebookProfile
        TempStringArray(0) = UserID

        ' True when at least one profile comes back, and only the first is used.
        If usersGetInfo(TempStringArray, TempProfile) > 0 Then
            Profile = TempProfile(0)
            Return True
        End If

        Return False
    End Function

    'Get a detailed list of users
    Public Function usersGetInfo(ByRef UserIDs As String(), ByRef Profiles As FacebookProfile()) As Integer
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Dim Response As String

        'Create the list of IDs to look up
        Dim IDList As String = ""
        Dim i As Integer
        For i = 0 To UserIDs.Length - 1
            If i > 0 Then
                IDList = IDList & ","
            End If
            IDList = IDList & UserIDs(i)
        Next

        Params.Add("uids", IDList)
        ' These are the fields ProcessProfiles reads; a field read there must also be requested
        ' here.
        Params.Add("fields", "uid,about_me,activities,affiliations,birthday,books," & _
                             "current_location,education_history,first_name," & _
                             "hometown_location,hs_info,interests,is_app_user,last_name," & _
                             "meeting_for,meeting_sex,movies,music,pic,pic_small,pic_big,political," & _
                             "profile_update_time,relationship_status,quotes,religion,sex," & _
                             "significant_other_id,tv,work_history,status,notes_count,wall_count")
        Response = callRemoteMethod("facebook.users.getInfo", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return Nothing
        End If

        'Load the profiles into an array
        Dim ProfileCount As Integer
        Try
            ' A parse failure gives 0 profiles rather than an exception.
            ProfileCount = ProcessProfiles(Response, Profiles)
        Catch ex As Exception
            ProfileCount = 0
        End Try

        Return ProfileCount
    End Function

    'Get the UID of the current user
    Public Function usersGetLoggedInUser() As String
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return 0

        Dim Response As String = callRemoteMethod("facebook.users.getLoggedInUser")

        'If there were errors, ignore the rest of the function 
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return 0
        End If

        Dim UIDString As String
        Try
            UIDString = GetXMLData(Response, "users_getLoggedInUser_response")
        Catch ex As Exception
            UIDString = ""
        End Try

        Return UIDString
    End Function

    'Check to see if the user has the supplied extended permission
    Public Function usersHasAppPermission(ByVal PermissionToCheck As ApplicationPermission) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing
        ' Only the status and photo permissions are queried; any other value returns False without
        ' a request.
        If PermissionToCheck <> ApplicationPermission.PermissionToUpdateStatus And _
            PermissionToCheck <> ApplicationPermission.PermissionToUploadPhotos Then
            Return Nothing
        End If

        Dim Params As NameValueCollection
        Dim PermissionString As String

        Select Case PermissionToCheck
            Case ApplicationPermission.PermissionToUpdateStatus
                PermissionString = "status_update"
            Case ApplicationPermission.PermissionToUploadPhotos
                PermissionString = "photo_upload"
            Case ApplicationPermission.PermissionToCreateListings
                PermissionString = "create_listing"
            Case Else
                Return False
        End Select

        Params = New NameValueCollection
        Params.Add("ext_perm", PermissionString)

        Dim Response As String = callRemoteMethod("facebook.users.hasAppPermission", Params)

        'Return the results
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        ' True only when the reply element holds "1".
        If GetXMLData(Response, "users_hasAppPermission_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Determine if the current user has added the current application
    Public Function usersIsAppAdded() As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return Nothing

        Dim Response As String = callRemoteMethod("facebook.users.isAppAdded")

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        If GetXMLData(Response, "users_isAppAdded_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Set a user's status
    Public Function usersSetStatus(ByVal StatusText As String, _
                                   Optional ByVal CheckForPermission As Boolean = False) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'If a blank status message was passed in, call the other version of this function
        If StatusText = "" Then
            ' An empty text is treated as a request to clear the status.
            Return usersSetStatus(True, CheckForPermission)
        End If

        'Check to see if the user has permission to set a status message
        If CheckForPermission Then
            ' The permission check is an extra request, and it resets the error state itself
            ' before the status call.
            If Not usersHasAppPermission(ApplicationPermission.PermissionToUpdateStatus) Then
                Return False
            End If
        End If

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        Params.Add("status", StatusText)

        Dim Response As String = callRemoteMethod("facebook.users.setStatus", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        If GetXMLData(Response, "users_setStatus_response") = "1" Then
            Return True
        End If

        Return False
    End Function

    'Set a user's status
    Public Function usersSetStatus(ByVal Clear As Boolean, _
                                   Optional ByVal CheckForPermission As Boolean = False) As Boolean
        ClearLastError()        'Clear previous errors

        'Make sure the user is logged in
        If Not m_LoggedIn Then Return False

        'Check to see if the user has permission to set a status message
        If CheckForPermission Then
            If Not usersHasAppPermission(ApplicationPermission.PermissionToUpdateStatus) Then
                Return False
            End If
        End If

        'Create a new collection to hold the parameters to include in the post
        Dim Params As New NameValueCollection
        ' With clear=0 no status text is sent, only the flag.
        If Clear Then
            Params.Add("clear", "1")
        Else
            Params.Add("clear", "0")
        End If

        Dim Response As String = callRemoteMethod("facebook.users.setStatus", Params)

        'If there were errors, ignore the rest of the function
        If IsFacebookError(Response) Then
            ParseFacebookError(Response)
            If m_UseExceptionBasedErrors Then Throw New Exception("A Facebook Error occured in the " & _
                                                                  m_LastErrorFunction & _
                                                                  " function. The error code returned was " & _
                                                                  m_LastErrorNumber & _
                                                                  "." & vbCrLf & vbCrLf & "From Facebook: " & _
                                                                  m_LastErrorMessage)
            Return False
        End If

        If GetXMLData(Response, "users_setStatus_response") = "1" Then
            Return True
        End If

        Return False
    End Function

#End Region

#End Region

#Region " Helper Methods & Functions "

#Region " Class specific functions "

    'Convert a Facebook time stamp to a DateTime value
    Private Function DecodeFacebookTimestamp(ByVal Timestamp As String) As Date
        ' Reads a count of seconds since 1 Jan 1970 UTC and returns local time, so "86400" is 2
        ' Jan 1970 00:00 UTC shown in the local zone. An empty or unreadable value returns 1 Jan
        ' 1970 itself, without conversion, which is the value InfiniteSession tests for.
        Dim DateMin As New DateTime(1970, 1, 1)

        If Timestamp = "" Then
            Return DateMin
        End If

        Try
            Dim PosixTime As Double = CDbl(Timestamp)
            Dim ConvertedTime As DateTime = DateMin.AddSeconds(PosixTime)

            ' DateMin has no kind, and ToLocalTime treats such a value as UTC.
            Return ConvertedTime.ToLocalTime()
        Catch ex As Exception
            Return DateMin
        End Try
    End Function

    'Convert a DateTime value to a Facebook time stamp
    Private Function EncodeFacebookTimestamp(ByVal Timestamp As Date) As String
        ' A Date of unspecified kind is taken as local time here. The result is the number of
        ' seconds since 1 Jan 1970 UTC, written as text with any fraction kept: 1 Jan 1970
        ' 00:00:01.5 UTC gives "1.5".
        Dim TempTimestamp As DateTime = Timestamp.ToUniversalTime

        Dim TimeSinceOrigin As TimeSpan
        Dim origin As New DateTime(1970, 1, 1)

        TimeSinceOrigin = TempTimestamp - origin

        Return TimeSinceOrigin.TotalSeconds
    End Function

    'Used to parse Facebook Response XML for data elements
    Public Function GetXMLData(ByRef ResponseData As String, _
                               ByVal XMLElement As String, _
                               Optional ByVal SkipCount As Integer = 0) As String
        ' Returns the text between an opening tag of the named element and the first closing tag
        ' after it, after skipping SkipCount closing tags. It is a string scan, not an XML parser.
        ' Entities stay encoded, and the match ends at the first closing tag, so an element nested
        ' inside another of the same name is cut short. The result is "" when the element is
        ' absent, empty or cannot be cut out.
        Dim i As Integer

        ' A self-closing "<name/>" anywhere in the data makes the result "" for every SkipCount,
        ' even when other occurrences of the element hold text.
        If InStr(ResponseData, "<" & XMLElement & "/>") Then Return ""

        ' The result is "" unless the data holds at least one opening tag of that name, with or
        ' without attributes, or one closing tag.
        If (InStr(ResponseData, "<" & XMLElement & ">") = 0 _
        And (InStr(ResponseData, "<" & XMLElement & " ") = 0 _
        And (InStr(ResponseData, "</" & XMLElement & ">") = 0))) Then Return ""

        'Set the actual element we're looking for!
        Dim LookForElement As String = "</" & XMLElement & ">"

        'Set the XML element we're looking for.
        If InStr(ResponseData, "<" & XMLElement & " ") Then
            ' If any occurrence carries attributes, the search uses "<name " for all occurrences.
            ' Elements written with attributes, such as the error_response element tested in
            ' IsFacebookError, are found this way.
            XMLElement = "<" & XMLElement & " "
        ElseIf InStr(ResponseData, "<" & XMLElement & ">") Then
            XMLElement = "<" & XMLElement & ">"
        End If

        'Trim the string to start searching from the XML root
        Dim MyString As String = ResponseData
        Dim NewXMLStart As Integer = 1

        Try
            For i = 0 To SkipCount - 1
                ' Each pass moves just past one more closing tag. With "<uid>1</uid><uid>2</uid>"
                ' and SkipCount 1, the closing tag is found at 7 and the start becomes 7 + 6 = 13.
                ' The rest then reads "<uid>2</uid>", so "2" is returned. With no closing tag left,
                ' InStr gives 0 and the start becomes the length of the tag: past the last element.
                NewXMLStart = InStr(NewXMLStart, MyString, LookForElement) + Len(LookForElement)
                If NewXMLStart = Len(LookForElement) Then Return ""
            Next i
            MyString = Mid(MyString, NewXMLStart)
        Catch ex As Exception
            Return ""
        End Try

        If (InStr(ResponseData, XMLElement) = 0) And (InStr(ResponseData, LookForElement) = 0) Then Return ""

        Try
            If Right(XMLElement, 1) = ">" Then
                MyString = Mid(MyString, InStr(MyString, XMLElement) + Len(XMLElement))
            Else
                MyString = Mid(MyString, InStr(MyString, XMLElement) + Len(XMLElement))
                ' In the attribute form, the content starts just after the next ">", which closes
                ' the opening tag.
                MyString = Mid(MyString, InStr(MyString, ">") + 1)
            End If
            ' When no closing tag follows, the length here is -1, Mid throws and the result is "".
            ' Callers that count upward with SkipCount reach the end of a list this way.
            MyString = Mid(MyString, 1, InStr(MyString, LookForElement) - 1)
        Catch ex As Exception
            MyString = ""
        End Try

        Return MyString
    End Function

    'Parse the user profiles in the response and set them into the userinfo array
    Private Function ProcessProfiles(ByRef Response As String, ByRef Profiles As FacebookProfile()) As Integer
        ' Cuts each <user> block out of the reply and fills one FacebookProfile per block, in
        ' reply order. Any exception, for example from a non-numeric wall_count, ends the whole
        ' call; the callers catch it and report 0 profiles.
        Dim i As Integer
        Dim Count As Integer
        Dim Profilexml(0) As String
        Dim MyString As String = Response
        Dim ParsedProfile As String

        'Parse the XML into a string array of xml
        Do While InStr(MyString, "<user>")
            ' Each slice starts one character before "<user>" and ends just before "</user>". The
            ' scan then resumes after "</user>", whose 7 characters the +7 skips.
            ParsedProfile = Mid(MyString, InStr(MyString, "<user>") - 1)
            ParsedProfile = Mid(ParsedProfile, 1, (InStr(ParsedProfile, "</user>") - 1))
            ReDim Preserve Profilexml(Count)
            Profilexml(Count) = ParsedProfile
            MyString = Mid(MyString, (InStr(MyString, "</user>") + 7))
            Count = Count + 1
        Loop

        ' With no <user> element Count is 0, and ReDim to -1 leaves an empty array rather than
        ' raising an error.
        ReDim Profiles(Count - 1)

        'Assign all the values of the parsed XML strings to the array
        For i = 0 To Count - 1
            'Initialize the profile
            Profiles(i) = New FacebookProfile

            'Get the basic user account information
            Profiles(i).UserID = GetXMLData(Profilexml(i), "uid")
            ' The web links are built from the uid alone, so they are filled even when every other
            ' field is empty.
            Profiles(i).WebProfileLink = "http://www.facebook.com/profile.php?id=" & Profiles(i).UserID
            Profiles(i).WebPokeLink = "http://www.facebook.com/poke.php?id=" & Profiles(i).UserID
            Profiles(i).WebAddFriendLink = "http://www.facebook.com/addfriend.php?id=" & Profiles(i).UserID
            Profiles(i).WebSendMessageLink = "http://www.facebook.com/message.php?id=" & Profiles(i).UserID
            Profiles(i).WebPicturesOfUserLink = "http://www.facebook.com/photos.php?id=" & Profiles(i).UserID
            Profiles(i).WebPicturesByUserLink = "http://www.facebook.com/photo_search.php?id=" & Profiles(i).UserID
            Profiles(i).WebNotesByUserLink = "http://www.facebook.com/notes.php?id=" & Profiles(i).UserID

            'Get the name information
            Profiles(i).Firstname = GetXMLData(Profilexml(i), "first_name")
            Profiles(i).Lastname = GetXMLData(Profilexml(i), "last_name")
            Profiles(i).Birthday = GetXMLData(Profilexml(i), "birthday")

            'Read the preference information
            Profiles(i).FavoriteMovies = GetXMLData(Profilexml(i), "movies")
            Profiles(i).FavoriteMusic = GetXMLData(Profilexml(i), "music")
            Profiles(i).FavoriteBooks = GetXMLData(Profilexml(i), "books")
            Profiles(i).Interests = GetXMLData(Profilexml(i), "interests")
            Profiles(i).PoliticalViews = GetXMLData(Profilexml(i), "political")
            Profiles(i).FavoriteQuotes = GetXMLData(Profilexml(i), "quotes")
            Profiles(i).FavoriteTVShows = GetXMLData(Profilexml(i), "tv")

            'Get the user descriptive history
            Profiles(i).AboutMe = GetXMLData(Profilexml(i), "about_me")
            Profiles(i).Activities = GetXMLData(Profilexml(i), "activities")
            Profiles(i).Religion = GetXMLData(Profilexml(i), "religion")

            'Get if this person is using the application
            If GetXMLData(Profilexml(i), "is_app_user") = "1" Then
                Profiles(i).IsApplicationUser = True
            End If

            ' A missing update time decodes to 1 Jan 1970.
            Profiles(i).ProfileUpdateTime = DecodeFacebookTimestamp(GetXMLData(Profilexml(i), "profile_update_time"))

            'Get the number of pieces of content by this user
            Dim ParsedString As String
            ParsedString = GetXMLData(Profilexml(i), "wall_count")
            If ParsedString = "" Then
                Profiles(i).WallCount = 0
            Else
                ' CInt throws on text that is not a number, and that exception leaves
                ' ProcessProfiles.
                Profiles(i).WallCount = CInt(ParsedString)
            End If

            ParsedString = GetXMLData(Profilexml(i), "notes_count")
            If ParsedString = "" Then
                Profiles(i).NotesCount = 0
            Else
                Profiles(i).NotesCount = CInt(ParsedString)
            End If

            'Get the relationship status
            Select Case GetXMLData(Profilexml(i), "relationship_status")
                ' A status text not listed here leaves the field at its default, Unspecified.
                Case ""
                    Profiles(i).RelationshipStatus = RelationshipStatus.Unspecified
                Case "Single"
                    Profiles(i).RelationshipStatus = RelationshipStatus.IsSingle
                Case "In a Relationship"
                    Profiles(i).RelationshipStatus = RelationshipStatus.InARelationship
                Case "In an Open Relationship"
                    Profiles(i).RelationshipStatus = RelationshipStatus.InAnOpenRelationship
                Case "Engaged"
                    Profiles(i).RelationshipStatus = RelationshipStatus.Engaged
                Case "Married"
                    Profiles(i).RelationshipStatus = RelationshipStatus.Married
                Case "It's Complicated"
                    Profiles(i).RelationshipStatus = RelationshipStatus.ItsComplicated
            End Select

            Profiles(i).SignificantOtherID = GetXMLData(Profilexml(i), "significant_other_id")

            'Get the picture information
            Profiles(i).PictureSmallURL = Replace(GetXMLData(Profilexml(i), "pic_small"), "&amp;", "&")
            Profiles(i).PictureURL = Replace(GetXMLData(Profilexml(i), "pic"), "&amp;", "&")
            Profiles(i).PictureBigURL = Replace(GetXMLData(Profilexml(i), "pic_big"), "&amp;", "&")

            'Parse the "Meeting Sex" information
            Dim TempString As String
            TempString = GetXMLData(Profilexml(i), "meeting_sex")

            If TempString <> "" Then
                Dim Counter As Integer = 0
                Dim ParsedValue As String

                ParsedValue = GetXMLData(TempString, "sex")
                Do While ParsedValue <> ""
                    Select Case ParsedValue
                        Case "Male"
                            ' Here Gender is used as a set of bits. Male and Female together give
                            ' 1 Or 2 = 3, a value with no member name of its own.
                            Profiles(i).LookingForGenders = Profiles(i).LookingForGenders Or Gender.Male
                        Case "Female"
                            Profiles(i).LookingForGenders = Profiles(i).LookingForGenders Or Gender.Female
                    End Select
                    ParsedValue = GetXMLData(TempString, "sex", Counter)
                    Counter = Counter + 1
                Loop
            End If

            ' The meeting_sex block holds its own <sex> elements. It is cut out of the profile
            ' text so that the user's own "sex" read below is not taken from it. 14 is the length
            ' of "</meeting_sex>".
            Profilexml(i) = Mid(Profilexml(i), 1, InStr(Profilexml(i), "<meeting_sex") - 1) & _
                            Mid(Profilexml(i), (InStr(Profilexml(i), "</meeting_sex>") + 14))

            'Get the gender
            Select Case GetXMLData(Profilexml(i), "sex")
                ' These values are lower case, while the meeting_sex entries above are
                ' capitalised. Any other text leaves Gender at its default, Unspecified.
                Case "male"
                    Profiles(i).Gender = Gender.Male
                Case "female"
                    Profiles(i).Gender = Gender.Female
                Case ""
                    Profiles(i).Gender = Gender.Unspecified
            End Select

            'Get the Location information
            Profiles(i).HometownLocation = New LocationInfo
            TempString = GetXMLData(Profilexml(i), "hometown_location")
            If TempString <> "" Then
                Profiles(i).HometownLocation.City = GetXMLData(TempString, "city")
                Profiles(i).HometownLocation.State = GetXMLData(TempString, "state")
                Profiles(i).HometownLocation.Country = GetXMLData(TempString, "country")
                Profiles(i).HometownLocation.ZipCode = GetXMLData(TempString, "zip")
            End If

            Profiles(i).CurrentLocation = New LocationInfo
            TempString = GetXMLData(Profilexml(i), "current_location")
            If TempString <> "" Then
                Profiles(i).CurrentLocation.City = GetXMLData(TempString, "city")
                Profiles(i).CurrentLocation.State = GetXMLData(TempString, "state")
                Profiles(i).CurrentLocation.Country = GetXMLData(TempString, "country")
                Profiles(i).CurrentLocation.ZipCode = GetXMLData(TempString, "zip")
            End If

            'Parse the Affiliation information
            TempString = GetXMLData(Profilexml(i), "affiliations")
            If TempString <> "" Then
                Dim TemporaryAffiliation As AffiliationInfo
                Dim ParsedValue As String

                ParsedValue = GetXMLData(TempString, "affiliation")
                Do While ParsedValue <> ""
                    TemporaryAffiliation = New AffiliationInfo
                    TemporaryAffiliation.NID = GetXMLData(ParsedValue, "nid")
                    Select Case GetXMLData(ParsedValue, "type")
                        Case "college"
                            TemporaryAffiliation.AffiliationType = AffiliationType.College
                        Case "high school"
                            TemporaryAffiliation.AffiliationType = AffiliationType.HighSchool
                        Case "work"
                            TemporaryAffiliation.AffiliationType = AffiliationType.Work
                        Case "region"
                            TemporaryAffiliation.AffiliationType = AffiliationType.Geography
                    End Select
                    TemporaryAffiliation.Name = GetXMLData(ParsedValue, "name")
                    TemporaryAffiliation.Year = GetXMLData(ParsedValue, "year")
                    TemporaryAffiliation.Status = GetXMLData(ParsedValue, "status")

                    ' The array grows by one per entry. AffiliationCount always equals its length,
                    ' and the array stays Nothing when there are no entries.
                    ReDim Preserve Profiles(i).Affiliations(Profiles(i).AffiliationCount)
                    Profiles(i).Affiliations(Profiles(i).AffiliationCount) = _
                        TemporaryAffiliation

                    Profiles(i).AffiliationCount = Profiles(i).AffiliationCount + 1
                    ParsedValue = GetXMLData(TempString, "affiliation", _
                                             Profiles(i).AffiliationCount)
                Loop
            End If

            ' Affiliation blocks carry their own <status>, <name> and <year> elements. They are
            ' cut out so that the "status" read below is the user's own. 15 is the length of
            ' "</affiliations>".
            Profilexml(i) = Mid(Profilexml(i), 1, InStr(Profilexml(i), "<affiliations")) & _
                            Mid(Profilexml(i), (InStr(Profilexml(i), "</affiliations>") + 15))

            'Parse the status update information
            Profiles(i).CurrentStatus = New UserStatus()
            TempString = GetXMLData(Profilexml(i), "status")
            If TempString <> "" Then
                Profiles(i).CurrentStatus.Status = GetXMLData(TempString, "message")
                Profiles(i).CurrentStatus.UpdateTime = _
                    DecodeFacebookTimestamp(GetXMLData(TempString, "time"))
            End If


            'Parse the High School information
            Profiles(i).HighSchool1 = New SchoolInfo()
            Profiles(i).HighSchool2 = New SchoolInfo()
            TempString = GetXMLData(Profilexml(i), "hs_info")
            If TempString <> "" Then
                Profiles(i).HighSchool1.Name = GetXMLData(TempString, "hs1_name")
                ' hs_info has a single grad_year. The first school always gets it; the second gets
                ' it only when it has a name.
                Profiles(i).HighSchool1.ID = GetXMLData(TempString, "hs1_id")
                Profiles(i).HighSchool1.GraduationYear = GetXMLData(TempString, "grad_year")

                Profiles(i).HighSchool2.Name = GetXMLData(TempString, "hs2_name")
                Profiles(i).HighSchool2.ID = GetXMLData(TempString, "hs2_id")
                If Profiles(i).HighSchool2.Name <> "" Then
                    Profiles(i).HighSchool2.GraduationYear = GetXMLData(TempString, "grad_year")
                End If
            End If

            'Parse the "Looking For" information
            Dim MeetingFor As String
            MeetingFor = GetXMLData(Profilexml(i), "meeting_for")
            If MeetingFor <> "" Then
                Dim Counter As Integer = 0
                Dim ParsedValue As String

                ParsedValue = GetXMLData(MeetingFor, "seeking")
                Do While ParsedValue <> ""
                    Select Case ParsedValue
                        Case "Friendship"
                            ' LookingFor values are bits and are combined, so Friendship and
                            ' Dating give 1 Or 4 = 5.
                            Profiles(i).LookingFor = Profiles(i).LookingFor Or LookingFor.Friendship
                        Case "Dating"
                            Profiles(i).LookingFor = Profiles(i).LookingFor Or LookingFor.Dating
                        Case "A Relationship"
                            Profiles(i).LookingFor = Profiles(i).LookingFor Or LookingFor.Relationship
                        Case "Random Play"
                            Profiles(i).LookingFor = Profiles(i).LookingFor Or LookingFor.RandomPlay
                        Case "Whatever I can get"
                            Profiles(i).LookingFor = Profiles(i).LookingFor Or LookingFor.WhateverICanGet
                    End Select
                    ParsedValue = GetXMLData(MeetingFor, "seeking", Counter)
                    Counter = Counter + 1
                Loop
            End If

            'Parse the Education information
            TempString = GetXMLData(Profilexml(i), "education_history")
            If TempString <> "" Then
                Dim TemporarySchool As SchoolInfo
                Dim ParsedValue As String
                Dim ConcentrationsBlock As String
                Dim ParsedConcentration As String
                Dim ConcentrationIndex As Integer

                ParsedValue = GetXMLData(TempString, "education_info")
                Do While ParsedValue <> ""
                    TemporarySchool = New SchoolInfo
                    TemporarySchool.Name = GetXMLData(ParsedValue, "name")
                    TemporarySchool.GraduationYear = GetXMLData(ParsedValue, "year")

                    ConcentrationsBlock = GetXMLData(ParsedValue, "concentrations")
                    ParsedConcentration = GetXMLData(ConcentrationsBlock, "concentration")
                    ConcentrationIndex = 0

                    Do While ParsedConcentration <> ""
                        ' Concentrations become one comma-separated string, and the two-character
                        ' trim below removes the final ", ". "Math" and "Physics" give "Math,
                        ' Physics".
                        TemporarySchool.Concentrations = TemporarySchool.Concentrations & _
                                                                 ParsedConcentration & ", "
                        ConcentrationIndex = ConcentrationIndex + 1
                        ParsedConcentration = GetXMLData(ConcentrationsBlock, "concentration", ConcentrationIndex)
                    Loop

                    If TemporarySchool.Concentrations <> "" Then
                        TemporarySchool.Concentrations = Left(TemporarySchool.Concentrations, Len(TemporarySchool.Concentrations) - 2)
                    End If

                    ' As with affiliations, EducationCount equals the array length, and the array
                    ' is Nothing with no entries.
                    ReDim Preserve Profiles(i).EducationInfo(Profiles(i).EducationCount)
                    Profiles(i).EducationInfo(Profiles(i).EducationCount) = _
                        TemporarySchool

                    Profiles(i).EducationCount = Profiles(i).EducationCount + 1
                    ParsedValue = GetXMLData(TempString, "education_info", _
                                             Profiles(i).EducationCount)
                Loop
            End If

            'Parse the Work information
            TempString = GetXMLData(Profilexml(i), "work_history")
            If TempString <> "" Then
                Dim TemporaryWork As WorkInfo
                Dim ParsedValue As String
                Dim TemporaryLocation As String

                ParsedValue = GetXMLData(TempString, "work_info")
                Do While ParsedValue <> ""
                    TemporaryWork = New WorkInfo
                    TemporaryWork.CompanyName = GetXMLData(ParsedValue, "company_name")
                    TemporaryWork.Position = GetXMLData(ParsedValue, "position")
                    TemporaryWork.Description = GetXMLData(ParsedValue, "description")

                    TemporaryWork.Location = New LocationInfo
                    TemporaryLocation = GetXMLData(ParsedValue, "location")
                    If TemporaryLocation <> "" Then
                        TemporaryWork.Location.City = GetXMLData(TemporaryLocation, "city")
                        TemporaryWork.Location.State = GetXMLData(TemporaryLocation, "state")
                        TemporaryWork.Location.Country = GetXMLData(TemporaryLocation, "country")
                        TemporaryWork.Location.ZipCode = GetXMLData(TemporaryLocation, "zip")
                    End If
                    TemporaryWork.StartDate = GetXMLData(ParsedValue, "start_date")
                    TemporaryWork.EndDate = GetXMLData(ParsedValue, "end_date")

                    ' WorkHistoryCount equals the array length, and the array is Nothing with no
                    ' entries.
                    ReDim Preserve Profiles(i).WorkHistory(Profiles(i).WorkHistoryCount)
                    Profiles(i).WorkHistory(Profiles(i).WorkHistoryCount) = _
                        TemporaryWork

                    Profiles(i).WorkHistoryCount = Profiles(i).WorkHistoryCount + 1
                    ParsedValue = GetXMLData(TempString, "work_info", _
                                             Profiles(i).WorkHistoryCount)
                Loop
            End If
        Next i

        Return Count
    End Function

    'Process the events returned by the server and load them into the event array
    Private Function ProcessEvents(ByRef Response As String, _
                                   ByRef FBEvent As FacebookEvent(), _
                                   Optional ByVal RSVPStatus As RSVPStatus = Nothing) As Integer
        ' Cuts out <event> blocks in the same way as ProcessProfiles; 8 is the length of
        ' "</event>". The RSVP value passed in is copied onto every event because it is not read
        ' from the event text. Without it, events get NotSpecified (0).
        Dim i As Integer
        Dim Count As Integer
        Dim Eventxml(0) As String
        Dim MyString As String = Response
        Dim ParsedEvent As String

        'Parse the XML into a string array of xml
        Do While InStr(MyString, "<event>")
            ParsedEvent = Mid(MyString, InStr(MyString, "<event>") - 1)
            ParsedEvent = Mid(ParsedEvent, 1, (InStr(ParsedEvent, "</event>") - 1))
            ReDim Preserve Eventxml(Count)
            Eventxml(Count) = ParsedEvent
            MyString = Mid(MyString, (InStr(MyString, "</event>") + 8))
            Count = Count + 1
        Loop

        ' With no events Count is 0, and ReDim to -1 gives an empty array.
        ReDim FBEvent(Count - 1)

        'Assign all the values of the parsed XML strings to the array
        For i = 0 To Count - 1
            'Assign the automatic information
            FBEvent(i) = New FacebookEvent
            FBEvent(i).EventID = GetXMLData(Eventxml(i), "eid")
            FBEvent(i).Name = GetXMLData(Eventxml(i), "name")
            FBEvent(i).TagLine = GetXMLData(Eventxml(i), "tagline")
            FBEvent(i).NetworkID = GetXMLData(Eventxml(i), "nid")
            FBEvent(i).Host = GetXMLData(Eventxml(i), "host")
            FBEvent(i).Description = GetXMLData(Eventxml(i), "description")
            FBEvent(i).EventType = GetXMLData(Eventxml(i), "event_type")
            FBEvent(i).EventSubtype = GetXMLData(Eventxml(i), "event_subtype")
            FBEvent(i).Location = GetXMLData(Eventxml(i), "location")

            FBEvent(i).SmallPicture = GetXMLData(Eventxml(i), "pic_small")
            FBEvent(i).MediumPicture = GetXMLData(Eventxml(i), "pic")
            FBEvent(i).LargePicture = GetXMLData(Eventxml(i), "pic_large")

            FBEvent(i).StartTime = DecodeFacebookTimestamp(GetXMLData(Eventxml(i), "start_time"))
            FBEvent(i).EndTime = DecodeFacebookTimestamp(GetXMLData(Eventxml(i), "end_time"))

            FBEvent(i).UpdatedTime = DecodeFacebookTimestamp(GetXMLData(Eventxml(i), "update_time"))

            FBEvent(i).RSVP = RSVPStatus

            'Get the Location information
            Dim TempString As String
            TempString = GetXMLData(Eventxml(i), "venue")
            FBEvent(i).Venue = New LocationInfo
            If TempString <> "" Then
                FBEvent(i).Venue.Street = GetXMLData(Eventxml(i), "street")
                FBEvent(i).Venue.City = GetXMLData(Eventxml(i), "city")
                FBEvent(i).Venue.State = GetXMLData(Eventxml(i), "state")
                FBEvent(i).Venue.Country = GetXMLData(Eventxml(i), "country")
            End If

            FBEvent(i).Creator = GetXMLData(Eventxml(i), "creator")
        Next i

        Return Count
    End Function

    'Parse the groups returned by the server and load them into the group array
    Private Function ProcessGroups(ByRef Response As String, _
                                   ByRef Groups As FacebookGroup()) As Integer
        ' Cuts out <group> blocks in the same way as ProcessEvents; 8 is the length of "</group>".
        ' Callers catch any exception and report 0 groups.
        Dim i As Integer
        Dim Count As Integer
        Dim GroupXML(0) As String
        Dim MyString As String = Response
        Dim ParsedGroup As String

        'Parse the XML into a string array of xml
        Do While InStr(MyString, "<group>")
            ParsedGroup = Mid(MyString, InStr(MyString, "<group>") - 1)
            ParsedGroup = Mid(ParsedGroup, 1, (InStr(ParsedGroup, "</group>") - 1))
            ReDim Preserve GroupXML(Count)
            GroupXML(Count) = ParsedGroup
            MyString = Mid(MyString, (InStr(MyString, "</group>") + 8))
            Count = Count + 1
        Loop

        ReDim Groups(Count - 1)

        'Assign all the values of the parsed XML strings to the array
        For i = 0 To Count - 1
            'Assign the automatic information
            Groups(i) = New FacebookGroup
            Groups(i).GroupID = GetXMLData(GroupXML(i), "gid")
            Groups(i).Name = GetXMLData(GroupXML(i), "name")
            Groups(i).NetworkID = GetXMLData(GroupXML(i), "nid")
            Groups(i).Description = GetXMLData(GroupXML(i), "description")
            Groups(i).GroupType = GetXMLData(GroupXML(i), "group_type")
            Groups(i).GroupSubType = GetXMLData(GroupXML(i), "group_subtype")
            Groups(i).RecentNews = GetXMLData(GroupXML(i), "recent_news")

            Groups(i).UpdatedTime = DecodeFacebookTimestamp(GetXMLData(GroupXML(i), "update_time"))

            Groups(i).Office = GetXMLData(GroupXML(i), "office")
            Groups(i).Website = GetXMLData(GroupXML(i), "website")

            Groups(i).SmallPicture = GetXMLData(GroupXML(i), "pic_small")
            Groups(i).MediumPicture = GetXMLData(GroupXML(i), "pic")
            Groups(i).LargePicture = GetXMLData(GroupXML(i), "pic_large")

            'Get the Location information
            Dim TempString As String
            TempString = GetXMLData(GroupXML(i), "venue")
            Groups(i).Venue = New LocationInfo
            If TempString <> "" Then
                Groups(i).Venue.Street = GetXMLData(GroupXML(i), "street")
                Groups(i).Venue.City = GetXMLData(GroupXML(i), "city")
                Groups(i).Venue.State = GetXMLData(GroupXML(i), "state")
                Groups(i).Venue.Country = GetXMLData(GroupXML(i), "country")
            End If

            Groups(i).Creator = GetXMLData(GroupXML(i), "creator")
        Next i

        Return Count
    End Function

    ''' <summary>
    ''' Adds at most the first four feed items, as image_1 to image_4 with matching image_N_link
    ''' keys. The number follows the item's place in the array, so items with an empty location
    ''' leave gaps: locations "a", "" and "c" give image_1 and image_3.
    ''' </summary>
    Private Sub ProcessImages(ByRef Parameters As NameValueCollection, _
                              ByRef FeedItems As FeedItem())
        Dim Counter As Integer

        For Counter = 0 To FeedItems.Length - 1
            If Counter + 1 > 4 Then
                Exit For
            End If

            If FeedItems(Counter).ImageLocation <> "" Then
                Parameters.Add("image_" & Counter + 1, FeedItems(Counter).ImageLocation)
                Parameters.Add("image_" & Counter + 1 & "_link", FeedItems(Counter).ImageLink)
            End If
        Next

    End Sub

    'Make the actual API call
    Private Function callRemoteMethod(ByVal MethodName As String, _
                                      Optional ByVal Parameters As NameValueCollection = Nothing, _
                                      Optional ByVal UseSSL As Boolean = True) As String

        ' Sends one signed POST to the REST server and returns the raw reply text. The standard
        ' keys and "sig" are added to the caller's own collection. Each call therefore needs a
        ' fresh collection: reusing one would add every key a second time and change both the post
        ' and the signature.
        If Parameters Is Nothing Then
            Parameters = New NameValueCollection
        End If

        ' Rnd returns at least 0 and less than 1, and CInt rounds, so call_id grows by 1 to 11 on
        ' every request. The number is part of CurrentSession, so a restored session keeps
        ' counting from the saved value.
        m_RequestNumber = m_RequestNumber + (1 + CInt(Rnd() * 10))

        Parameters.Add("api_key", m_APIKey)
        Parameters.Add("method", MethodName)
        Parameters.Add("session_key", m_SessionKey)
        Parameters.Add("call_id", m_RequestNumber)
        Parameters.Add("v", "1.0")

        Dim Sig As String
        Try
            ' The signature covers every parameter added above. All keys must therefore be in
            ' place before this line, and only "sig" may be added after it.
            Sig = GenerateSignature(Parameters)
        Catch ex As Exception
            ' A signing failure returns an empty reply. IsFacebookError does not treat "" as an
            ' error, so callers carry on and their element lookups come back empty.
            Return ""
        End Try

        Parameters.Add("sig", Sig)

        'Join all the parameters into a big POST data string
        Dim PostData As String = ""
        Dim i As Integer
        For i = 0 To Parameters.Count - 1
            If PostData <> "" Then
                PostData = PostData & "&"
            End If

            PostData = PostData & Parameters.Keys(i) & "=" & WebUtility.UrlEncode(Parameters(i))
        Next

        Dim webClient As New WebClient()
        Dim ResponseBytes() As Byte
        webClient.Headers.Add("Content-Type", "application/x-www-form-urlencoded")

        'Upload the data to Facebook
        Dim Req() As Byte = System.Text.Encoding.ASCII.GetBytes(PostData)
        Dim URL As String
        Try
            ' Every caller in this class uses the default, so these requests go over https.
            If UseSSL = False Then
                URL = "http://" & ServerURL
            Else
                URL = "https://" & ServerURL
            End If

            ResponseBytes = webClient.UploadData(URL, "POST", Req)
        Catch ex As Exception
            ' Network failures, and the non-success status codes that WebClient raises as
            ' exceptions, come back as an error reply of code 1, Facebook's unknown error, with the
            ' exception's message, so callers record and report them as any other error reply.
            Return "<error_response xmlns=""http://api.facebook.com/1.0/""><error_code>1</error_code><error_msg>" & _
                   ex.Message & "</error_msg><request_args list=""true""><arg><key>method</key><value>" & _
                   MethodName & "</value></arg></request_args></error_response>"
        End Try

        Return System.Text.Encoding.UTF8.GetString(ResponseBytes)
    End Function

    'Given a collection of name value pairs, generate a signature that Facebook will accept
    Private Function GenerateSignature(ByRef Parameters As NameValueCollection) As String
        ' Builds the request signature. Every key=value pair is taken in key order and joined with
        ' no separator, the secret is appended, and the text is hashed with MD5 and written as 32
        ' lower-case hex digits. For api_key=k, call_id=5 and v=1.0 with secret s, the hashed text
        ' is "api_key=kcall_id=5v=1.0s". The "sig" key must not be in the collection yet, or it
        ' would be hashed into itself.
        Dim i As Integer
        Dim Temp As String

        Dim MD5 As New MD5CryptoServiceProvider()
        Dim Hash As String = ""
        Dim Source() As Byte
        Dim StringToHash As String = ""
        ' An upper bound of Count gives this array one slot more than there are keys. That slot
        ' stays Nothing, sorts to the front and is skipped by the empty check below.
        Dim KeyList(Parameters.Count) As String
        For i = 0 To Parameters.Count - 1
            KeyList(i) = Parameters.Keys(i)
        Next

        ' Array.Sort orders the keys with the default string comparer of the current culture, so
        ' the order is not a plain byte order.
        Array.Sort(KeyList)

        For i = 0 To KeyList.Length - 1
            If KeyList(i) <> "" Then
                ' A key added more than once yields its values joined by commas, because the
                ' NameValueCollection indexer returns them that way. The signature then covers
                ' that joined text.
                StringToHash = StringToHash & KeyList(i) & "=" & Parameters(KeyList(i))
            End If
        Next

        ' Trim runs on the whole text after the secret is appended, so spaces at its very start or
        ' end, such as trailing spaces of the secret, are not hashed.
        StringToHash = Trim(StringToHash & m_Secret)
        Source = Encoding.UTF8.GetBytes(StringToHash)
        Dim Output() As Byte = MD5.ComputeHash(Source)

        For i = 0 To Output.Length - 1
            ' Hex gives no leading zero. A byte of 10 becomes "A", is padded to "0A" and ends as
            ' "0a" after ToLower, keeping every byte at two digits.
            Temp = Hex(Output(i))
            If Len(Temp) < 2 Then
                Temp = "0" & Temp
            End If
            Hash = Hash & Temp
        Next
        Return Hash.ToLower
    End Function

    'Function used to detect if the response received is an error
    Private Function IsFacebookError(ByRef Response As String) As Boolean
        ' The trailing space means only an error_response element written with attributes is
        ' recognised. "" and every other reply count as success.
        If InStr(Response, "<error_response ") Then
            Return True
        End If

        Return False
    End Function

    'Clear previous error data
    Private Sub ClearLastError()
        ' Assigning Nothing to an Integer stores 0.
        m_LastErrorNumber = Nothing
        m_LastErrorFunction = ""
        m_LastErrorMessage = ""
        m_FunctionLastError = False
    End Sub

    'Function used to parse Facebook Error response XML if an error occured
    Private Sub ParseFacebookError(ByRef Response As String)

        If IsFacebookError(Response) = False Then
            Exit Sub
        End If

        m_LastErrorNumber = GetXMLData(Response, "error_code")
        m_LastErrorMessage = GetXMLData(Response, "error_msg")

        'Get the function name
        Dim i As Integer
        ' The failing method's name is taken from the <arg> element whose key is "method". If none
        ' matches, LastErrorFunction stays "".
        Dim Temp As String = GetXMLData(Response, "arg")

        Do While Temp <> ""
            If GetXMLData(Temp, "key") = "method" Then
                m_LastErrorFunction = GetXMLData(Temp, "value")
                Exit Do
            End If
            i = i + 1
            Temp = GetXMLData(Response, "arg", i)
        Loop

        ' ErrorReturned becomes True only here. ClearLastError resets it at the start of every API
        ' method.
        m_FunctionLastError = True

    End Sub

#End Region

#End Region

#Region " Class Properties "

    ''' <summary>
    ''' Year, Status and NID hold the reply text as it came.
    ''' </summary>
    Public Structure AffiliationInfo
        Public AffiliationType As AffiliationType
        Public Name As String
        Public Status As String
        Public Year As String
        Public NID As String
    End Structure

    Public Enum AffiliationType As Integer
        College = 1
        HighSchool = 2
        Work = 3
        Geography = 4
    End Enum

    ''' <summary>
    ''' Values are powers of two. ExtendedPermissionURL and usersHasAppPermission accept one value
    ''' at a time.
    ''' </summary>
    Public Enum ApplicationPermission As Integer
        PermissionToUpdateStatus = 1
        PermissionToUploadPhotos = 2
        PermissionToCreateListings = 4
    End Enum

    Public Structure EventMembership
        Public UserID As String
        Public RSVPStatus As RSVPStatus
    End Structure

    Public Structure FacebookEvent
        Public EventID As String
        Public Name As String
        Public TagLine As String
        Public NetworkID As String
        Public SmallPicture As String
        Public MediumPicture As String
        Public LargePicture As String
        Public Host As String
        Public Description As String
        Public EventType As String
        Public EventSubtype As String
        Public Creator As String
        Public UpdatedTime As DateTime
        Public Location As String
        Public StartTime As DateTime
        Public EndTime As DateTime
        Public Venue As LocationInfo
        Public RSVP As RSVPStatus
    End Structure

    Public Structure FacebookGroup
        Public GroupID As String
        Public Name As String
        Public NetworkID As String
        Public Description As String
        Public GroupType As String
        Public GroupSubType As String
        Public RecentNews As String
        Public SmallPicture As String
        Public MediumPicture As String
        Public LargePicture As String
        Public Creator As String
        Public UpdatedTime As DateTime
        Public Office As String
        Public Website As String
        Public Venue As LocationInfo
    End Structure

    ''' <summary>
    ''' Each Count field equals the length of the array beside it, and that array is Nothing when
    ''' the count is 0.
    ''' </summary>
    Public Structure FacebookProfile
        Public UserID As String
        Public Firstname As String
        Public Lastname As String
        Public Gender As Gender
        Public LookingFor As LookingFor
        Public LookingForGenders As Gender
        Public AffiliationCount As Integer
        Public Affiliations() As AffiliationInfo
        Public SignificantOtherID As String
        Public Birthday As String
        Public PictureSmallURL As String
        Public PictureURL As String
        Public PictureBigURL As String
        Public RelationshipStatus As RelationshipStatus
        Public ProfileUpdateTime As Date
        Public CurrentStatus As UserStatus
        Public IsApplicationUser As Boolean
        Public WebProfileLink As String
        Public WebPokeLink As String
        Public WebAddFriendLink As String
        Public WebSendMessageLink As String
        Public WebPicturesOfUserLink As String
        Public WebPicturesByUserLink As String
        Public WebPostOnUserWallLink As String
        Public WebNotesByUserLink As String
        Public CurrentLocation As LocationInfo
        Public HometownLocation As LocationInfo
        Public HighSchool1 As SchoolInfo
        Public HighSchool2 As SchoolInfo
        Public EducationCount As Integer
        Public EducationInfo() As SchoolInfo
        Public WorkHistoryCount As Integer
        Public WorkHistory() As WorkInfo
        Public Religion As String
        Public PoliticalViews As String
        Public Interests As String
        Public Activities As String
        Public FavoriteBooks As String
        Public FavoriteMovies As String
        Public FavoriteMusic As String
        Public FavoriteTVShows As String
        Public FavoriteQuotes As String
        Public AboutMe As String
        Public NotesCount As Integer
        Public WallCount As Integer
    End Structure

    ''' <summary>
    ''' Only the first four items of an array are sent, and an item with an empty ImageLocation is
    ''' skipped.
    ''' </summary>
    Public Structure FeedItem
        Public ImageLocation As String
        Public ImageLink As String
    End Structure

    Public Structure FriendRelation
        Public UserID1 As String
        Public UserID2 As String
        Public AreFriends As Boolean
    End Structure

    ''' <summary>
    ''' Holds one gender in Gender and, in LookingForGenders, a set of bits where 3 means both.
    ''' </summary>
    Public Enum Gender As Integer
        Unspecified = 0
        Male = 1
        Female = 2
    End Enum

    Public Structure GroupMembership
        Public UserID As String
        Public MembershipType As MembershipType
    End Structure

    Public Structure LocationInfo
        Public Street As String
        Public City As String
        Public State As String
        Public Country As String
        Public ZipCode As String
    End Structure

    ''' <summary>
    ''' Bit values, combined with Or: Friendship and Dating make 5.
    ''' </summary>
    Public Enum LookingFor As Integer
        Unspecified = 0
        Friendship = 1
        Relationship = 2
        Dating = 4
        RandomPlay = 8
        WhateverICanGet = 16
    End Enum

    ''' <summary>
    ''' NotReplied is 0, the same value a new GroupMembership starts with.
    ''' </summary>
    Public Enum MembershipType As Integer
        NotReplied = 0
        Member = 1
        Officer = 2
        Admin = 4
    End Enum

    ''' <summary>
    ''' The link and source URLs already have &amp;amp; turned back into &amp;.
    ''' </summary>
    Public Structure Photo
        Public PhotoID As String
        Public AlbumID As String
        Public Link As String
        Public SmallSource As String
        Public MediumSource As String
        Public LargeSource As String
        Public Caption As String
        Public Created As DateTime
        Public Owner As String
    End Structure

    Public Structure PhotoAlbum
        Public Name As String
        Public AlbumID As String
        Public CoverPhotoID As String
        Public Created As DateTime
        Public Modified As DateTime
        Public Description As String
        Public Location As String
        Public Size As Integer
    End Structure

    ''' <summary>
    ''' User holds either a numeric uid or free text. photosAddTag picks tag_uid or tag_text by
    ''' whether the value converts to a number.
    ''' </summary>
    Public Structure PhotoTag
        Public PhotoID As String
        Public User As String
        Public Position As System.Drawing.Point
    End Structure

    ''' <summary>
    ''' NotSpecified (0) is what ProcessEvents stamps on events when no status was asked for.
    ''' </summary>
    Public Enum RSVPStatus As Integer
        NotSpecified = 0
        Attending = 1
        Unsure = 2
        Declined = 4
        NotReplied = 8
    End Enum

    ''' <summary>
    ''' Bit values, of which ProcessProfiles sets exactly one.
    ''' </summary>
    Public Enum RelationshipStatus As Integer
        Unspecified = 0
        IsSingle = 1
        InARelationship = 2
        InAnOpenRelationship = 4
        Engaged = 8
        Married = 16
        ItsComplicated = 32
    End Enum

    Public Structure SchoolInfo
        Public ID As String
        Public Name As String
        Public GraduationYear As String
        Public Concentrations As String
    End Structure

    ''' <summary>
    ''' Everything CurrentSession needs to rebuild a client on the same session. RequestNumber must
    ''' be kept so that call_id keeps growing from where it stopped.
    ''' </summary>
    Public Structure SessionInformation
        Public SessionKey As String
        Public AuthToken As String
        Public RequestNumber As Integer
        Public SessionExpires As DateTime
        Public Secret As String
    End Structure

    Public Structure Statistics
        Public UnreadMessages As Integer
        Public LastMessageTime As DateTime
        Public UnreadPokes As Integer
        Public LastPokeTime As DateTime
        Public UnreadShares As Integer
        Public LastShareTime As DateTime
        Public FriendRequests() As String
        Public GroupInvites() As String
        Public EventInvites() As String
    End Structure


    Public Structure UpdateIDMapping
        Public OldID As String
        Public NewID As String
    End Structure

    Public Structure UserStatus
        Public Status As String
        Public UpdateTime As DateTime
    End Structure

    Public Structure WorkInfo
        Public CompanyName As String
        Public Position As String
        Public Description As String
        Public Location As LocationInfo
        Public StartDate As String
        Public EndDate As String
    End Structure

#End Region

End Class
