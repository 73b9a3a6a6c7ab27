' Stores and reads settings through the VB GetSetting and SaveSetting helpers, and polls a web API
' for notifications. GetCurrentProfileName supplies the profile that selects a subsection under
' gSectionName. The e-mail, the decrypted password and the last event time are read from that
' subsection, while the maximum event count lives in the base section. REST_GetNotifications
' builds its JSON body in basJSON and sends it through SendRequestAndRetrieveResponse with a Basic
' header made from the stored credentials. It then writes the reply into a folder chain created
' under the user temp folder. Most failures are caught and turned into empty results or message
' boxes.
Imports Encrypter

Public Module basGlobals

    Public Const INTERVAL As Integer = 60000

    Public Const gAppName As String = "zenrono"
    Public Const gSectionName As String = "0x54193314495"
    Public Const g_AppTitle As String = "Notifications EXE"

    Public Const PROFILE As String = "PROFILE"
    Public Const DEFAULT_DATE_TIME As String = "2015-01-01T00:00:00Z"
    'Url Constants
    Public Const REST_GET_NOTIFICATIONS_URI As String = "https://www.mailhelper.example/webapi/api/v3/emails/Notifications"
    Public Const EMAILCADDIE_AUTO_LOGIN_URL As String = "https://www.mailhelper.example/app/Account/Outlook?"
    Public Const EMAILCADDIE_LOGINPAGE_URL As String = "https://www.mailhelper.example/Account/Login"

    ' folder constants
    Public Const ATempFolderName As String = "Veldebex"
    Public Const ETempFolderName As String = "EmailCaddie"
    Public Const NTempFolderName As String = "Notifications"

    ''' <summary>
    ''' Returns the UserEmail value from the current profile's subsection, trimmed; with no profile,
    ''' or on any exception, the result is an empty string.
    ''' </summary>
    Public Function GetUserEmail() As String
        Dim strReturnString As String = String.Empty
        Dim strProfileName As String = String.Empty

        Try
            strProfileName = Trim(GetCurrentProfileName)

            If strProfileName <> String.Empty Then
                strReturnString = GetSetting(gAppName, gSectionName & "\" & strProfileName, "UserEmail", "").Trim()
            Else
                strReturnString = String.Empty
            End If
        Catch ex As Exception
            strReturnString = String.Empty
        End Try

        Return (strReturnString)

    End Function

    ''' <summary>
    ''' Reads the Password value of the current profile and decrypts it with a Simple3Des object
    ''' built from the key text below. A missing profile, an empty stored value, a constructor
    ''' failure or a decryption exception all give an empty string, so callers cannot tell these
    ''' cases apart.
    ''' </summary>
    Public Function GetUserPassword() As String
        Dim objSimple3Des As Simple3Des = Nothing
        Dim strReturnString As String = String.Empty
        Dim strProfileName As String = String.Empty
        Dim strEncryptedPwd As String = String.Empty

        Try
            'Object
            Try
                objSimple3Des = New Simple3Des("Password")
            Catch ex As Exception
                objSimple3Des = Nothing
            End Try

            If Not (objSimple3Des Is Nothing) Then
                strProfileName = Trim(GetCurrentProfileName)
                If strProfileName <> String.Empty Then
                    strEncryptedPwd = GetSetting(gAppName, gSectionName & "\" & strProfileName, "Password", "").Trim()

                    If strEncryptedPwd <> String.Empty Then
                        strReturnString = objSimple3Des.DecryptData(strEncryptedPwd).Trim()
                    Else
                        strReturnString = String.Empty
                    End If
                Else
                    strReturnString = String.Empty
                End If
            Else
                strReturnString = String.Empty
            End If
        Catch ex As Exception
            strReturnString = String.Empty
        End Try

        Return (strReturnString)

    End Function

    ''' <summary>
    ''' Falls back to DEFAULT_DATE_TIME both when no profile is set and when the key is absent; on
    ''' an exception the user sees a message box and the empty initial value is returned.
    ''' </summary>
    Public Function GetLastEventTime() As String
        Dim strReturnString As String = String.Empty
        Dim strProfileName As String = String.Empty

        Try
            strProfileName = Trim(GetCurrentProfileName)
            If strProfileName <> String.Empty Then
                strReturnString = GetSetting(gAppName, gSectionName & "\" & strProfileName, "dtmLastEventTime", DEFAULT_DATE_TIME).Trim()
            Else
                strReturnString = DEFAULT_DATE_TIME
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "basGlobals.GetLastEventTime- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return (strReturnString)

    End Function

    ''' <summary>
    ''' The count is kept in the base section, shared by all profiles, and defaults to "10"; a
    ''' stored value that CInt cannot convert shows a message box and leaves the result at 0.
    ''' </summary>
    Public Function GetMaxNumberOfEvents() As Integer
        Dim intMaxNumOfEvents As Integer = 0

        Try
            intMaxNumOfEvents = CInt(GetSetting(gAppName, gSectionName, "intMaxNumberOfEvents", "10"))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "basGlobals.GetMaxNumberOfEvents- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return (intMaxNumOfEvents)

    End Function

    Public Sub SetMaxNumberOfEvents(intMaxNumOfEvents As Integer)
        Try
            SaveSetting(gAppName, gSectionName, "intMaxNumberOfEvents", CStr(intMaxNumOfEvents))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "basGlobals.SetMaxNumberOfEvents- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the getters, the profile name is not trimmed here, and nothing is saved when no
    ''' profile is set.
    ''' </summary>
    Public Sub SetLastEventTime(strTime As String)
        Dim strProfileName As String = String.Empty

        Try
            strProfileName = GetCurrentProfileName()
            If strProfileName <> String.Empty Then
                SaveSetting(gAppName, gSectionName & "\" & strProfileName, "dtmLastEventTime", strTime)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "basGlobals.SetLastEventTime- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The request and the file write run inside one Try, so any failure shows a message box and no
    ''' file is written.
    ''' </summary>
    Public Sub REST_GetNotifications()
        Dim PostURL As New System.Uri(REST_GET_NOTIFICATIONS_URI)
        Dim strPostData As String = String.Empty
        Dim PostData As Object
        Dim strJSONResponse As String = String.Empty
        Dim response As Object = Nothing

        Try

            ' The body is UTF-8 encoded into a byte array, which getResponseStream later writes
            ' using its Length.
            strPostData = Trim(getJSONNotificationPostData())

            PostData = System.Text.Encoding.UTF8.GetBytes(strPostData)

            ' The answer is left as a file, named by the time, for the next timer tick to show.
            If SendRequestAndRetrieveResponse(PostURL, "POST", PostData, response) Then
                ' The stream may also be the body of an HTTP error reply, which getResponseStream
                ' passes back, so it is saved just like a success.
                strJSONResponse = New IO.StreamReader(CType(response, IO.Stream)).ReadToEnd()
                ' The file name is the local time down to milliseconds, so files sort by time; a
                ' call at 09:05:03.042 ends in 090503042.json, 17 digits before the extension.
                IO.File.WriteAllText(CreateNotificationsInTempFolders() & "\" & Format(Date.Now, "yyyyMMddHHmmssfff") & ".json", strJSONResponse)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "basGlobals.REST_GetNotifications- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a response stream came back through the ByRef response. A method
    ''' other than GET or POST, compared case-insensitively, returns False before any network
    ''' activity. An exception, or no stream, ends with the function's default of False.
    ''' </summary>
    Public Function SendRequestAndRetrieveResponse(REST_URL As Uri, strWebRequestMethod As String, Optional data As Object = Nothing, Optional ByRef response As Object = Nothing) As Boolean
        Dim myRequest As System.Net.HttpWebRequest = Nothing
        Dim myResponse As Object = Nothing

        Try
            'create request
            myRequest = DirectCast(System.Net.WebRequest.Create(REST_URL), System.Net.HttpWebRequest)

            'set request method
            If strWebRequestMethod.ToUpper = "GET" Then
                myRequest.Method = "GET"
            ElseIf strWebRequestMethod.ToUpper = "POST" Then
                myRequest.Method = "POST"
            Else
                Return (False)
            End If
            'set request headers
            myRequest.ContentType = "application/json"
            ' The header value is rebuilt on every request, so a changed profile or password takes
            ' effect on the next call.
            myRequest.Headers.Add("Authorization", "Basic " & getVeldebexTrackingAuthorizationDetails())
            myRequest.PreAuthenticate = True
            ' HttpWebRequest.Timeout is in milliseconds, so the request waits up to 120 seconds.
            myRequest.Timeout = 120000

            'send request and reterieve response
            If data IsNot Nothing Then
                ' Both branches do the same work; whether a body is written is decided in
                ' getResponseStream by the method, not by data.
                myResponse = response
                getResponseStream(myRequest, data, myResponse)
                If myResponse IsNot Nothing Then
                    response = myResponse
                    Return (True)
                End If
            Else
                myResponse = response
                getResponseStream(myRequest, data, myResponse)
                If myResponse IsNot Nothing Then
                    response = myResponse
                    Return (True)
                End If
            End If

        Catch ex As Exception
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' Builds the Basic credentials as the Base64 of "email:password" in the system default
    ''' encoding; for example, a@b and p give a@b:p, which becomes YUBiOnA=. Because both getters
    ''' return empty on failure, missing settings yield Og==, the Base64 of a lone colon, rather
    ''' than an error.
    ''' </summary>
    Public Function getVeldebexTrackingAuthorizationDetails() As String
        Dim strUserDetails As String = String.Empty
        Dim strCredentialsUserNamePassword As String = String.Empty

        Try
            strCredentialsUserNamePassword = basGlobals.GetUserEmail & ":" & basGlobals.GetUserPassword
            strUserDetails = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(strCredentialsUserNamePassword))
        Catch ex As Exception
            strUserDetails = String.Empty
        End Try

        Return (strUserDetails)

    End Function

    ''' <summary>
    ''' Any method other than GET is treated as one that sends a body. data is late-bound, so it
    ''' must have a Length and be accepted by Stream.Write, like the byte array from
    ''' REST_GetNotifications.
    ''' </summary>
    Private Sub getResponseStream(myRequest As System.Net.HttpWebRequest, data As Object, ByRef response As IO.Stream)

        Try
            'send data if myRequest.method is a POST
            If myRequest.Method = "GET" Then
                response = myRequest.GetResponse.GetResponseStream
            Else
                Dim myStream As IO.Stream = myRequest.GetRequestStream
                myStream.Write(data, 0, data.Length)
                myStream.Close()
                'get json response from json stream
                response = myRequest.GetResponse.GetResponseStream
            End If
        Catch ex As System.Net.WebException
            ' A WebException for an HTTP error status still carries the server's reply, so its
            ' stream is returned as if the call succeeded. When the exception has no response, as
            ' with a timeout, this line throws and the caller's Catch returns False.
            response = ex.Response.GetResponseStream
        End Try

    End Sub

    ''' <summary>
    ''' The PROFILE key in the base section names the subsection used by the per-profile getters and
    ''' by SetLastEventTime; errors give an empty string.
    ''' </summary>
    Public Function GetCurrentProfileName() As String
        Dim strProfileName As String = String.Empty

        Try
            strProfileName = Trim(GetSetting(gAppName, gSectionName, PROFILE, String.Empty))
        Catch ex As Exception
            strProfileName = String.Empty
        End Try

        Return (strProfileName)

    End Function

    Public Function GetTempFolder() As String
        On Error GoTo ErrHandler
        Dim buffer As String
        Dim length As Long
        'buffer to hold temp path name
        buffer = New String(Chr(0), 144)
        'Get length of buffer (array size)
        length = Len(buffer)
        ' The 144-character buffer starts as all nulls, so the returned text ends at the first
        ' null; a positive return from GetTempPath is taken as success. If no null remains, InStr
        ' gives 0, Left fails, and ErrHandler runs.
        If basCleanUp.GetTempPath(length, buffer) > 0 Then
            'Return only valid characters
            GetTempFolder = Left(buffer, InStr(1, buffer, Chr(0)) - 1)
            Exit Function
        Else
            GetTempFolder = ""
            Exit Function
        End If
ErrHandler:
        Dim strProcName As String = "quasiTemporary.basCleanUp:GetJustTempFolder"
        Dim lngErrNum As Integer = Err.Number
        ' Only the message box runs here; the return value is left unset, so the function returns
        ' Nothing.
        MsgBox("Error number: " & Err.Number & " " & Err.Description, vbInformation, "Error in Archiving Class - Notifications EXE")
        Exit Function
    End Function

    Public Function CreateNotificationsInTempFolders() As String
        ' Create the veldebex, EmailCaddie and notifications folders 
        ' in tje user temp folder if they don't exist yet - the folder path of the
        ' quasi-temporary forlder is returned by the function.
        Dim strTempFolder As String = String.Empty

        On Error GoTo ErrHandler
        'Get the User Temp folder
        strTempFolder = GetTempFolder()
        'Create the Veldebex Folder
        If FolderExists(strTempFolder & "\" & ATempFolderName) = False Then
            'if an error occurs, just carry on regardless
            On Error Resume Next
            MkDir(strTempFolder & "\" & ATempFolderName)
            On Error GoTo 0
        End If
        'create the EmailCaddie\notifications folder
        If FolderExists(strTempFolder & "\" & ATempFolderName & "\" & ETempFolderName & "\" & NTempFolderName) = False Then
            'if an error occurs, just carry on regardless
            On Error Resume Next
            ' MkDir creates only the last folder of this path, so it succeeds only if the
            ' ETempFolderName level already exists; any error is ignored and left to the check
            ' below.
            MkDir(strTempFolder & "\" & ATempFolderName & "\" & ETempFolderName & "\" & NTempFolderName)
            On Error GoTo 0
        End If
        'return the notifications folder path
        If FolderExists(strTempFolder & "\" & ATempFolderName & "\" & ETempFolderName & "\" & NTempFolderName) = False Then
            CreateNotificationsInTempFolders = ""
        Else
            CreateNotificationsInTempFolders = strTempFolder & ATempFolderName & "\" & ETempFolderName & "\" & NTempFolderName
        End If
        'return
ErrDone:
        On Error GoTo 0
        'clear the error struct
        Err.Clear()
        Exit Function
ErrHandler:
        Dim strProcName As String = "basGlobals.CreateNotificationsInTempFolders"
        Dim lngErrNum As Integer = Err.Number
        MsgBox("Error " & Err.Number & ": " & Err.Description, MsgBoxStyle.Critical, "basGlobals.CreateNotificationsInTempFolders - Notifications EXE")
        CreateNotificationsInTempFolders = ""
        ' Resume ErrDone clears the error state and leaves with the empty string set above.
        Resume ErrDone
    End Function

    ''' <summary>
    ''' Dir with the Directory attribute also matches ordinary files, so a file with this name
    ''' counts as existing too.
    ''' </summary>
    Function FolderExists(ByVal strPath As String) As Boolean
        If Len(Dir(strPath, FileAttribute.Directory)) > 0 Then
            FolderExists = True
        Else
            FolderExists = False
        End If
    End Function

End Module
