Imports DiffuseDlg
Imports Newtonsoft.Json
Imports System.IO
Imports System.Xml

Public Class Form1

    Private rng As New Random()
    Private WithEvents _tmrNotifications As New Timer
    Private WithEvents trayIcon As NotifyIcon
    Private trayMenu As ContextMenu
    Public MAINTENANCE_FLAG As Boolean = False
    Private dtmHideNotification As Date = Date.Now


    Public Sub New()

        InitializeComponent()

        Call RefreshTrayArea()

        ' Create a simple tray menu with two items.
        trayMenu = New ContextMenu()
        ' VB relaxed delegate conversion lets this parameterless Sub serve as an EventHandler.
        trayMenu.MenuItems.Add("View Online", New EventHandler(AddressOf LoginToEmailCaddieWebsite))
        trayMenu.MenuItems.Add("Exit", New EventHandler(AddressOf OnExit))

        ' Create a tray icon using the application's own icon.
        trayIcon = New NotifyIcon()
        trayIcon.Icon = My.Resources.icon
        trayIcon.Text = "Email Caddie Notifications"
        trayIcon.ContextMenu = trayMenu
        trayIcon.Visible = True

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Set before the base call, which runs Form1_Load and starts the timer.
        Visible = False        ' Hide form window.
        ShowInTaskbar = False  ' Remove from taskbar.

        MyBase.OnLoad(e)
    End Sub

    Private Sub OnExit(ByVal sender As Object, ByVal e As EventArgs)
        Application.Exit()
    End Sub

    Private Sub LoginToEmailCaddieWebsite()
        Dim strCredentials As String = String.Empty
        Dim strUserEmail As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strReturnUrl As String = "/app/email/consolidatedtimeline"
        Dim strUrl As String = String.Empty
        Try
            strUrl = "https://www.tracking-portal.example/app/Account/Outlook?"

            ' Let's get the username
            strUserEmail = GetUserEmail()

            ' Let's get the password
            strPassword = GetUserPassword()

            ' Both values must be non-empty; otherwise the browser opens the login page.
            If strUserEmail <> String.Empty AndAlso strPassword <> String.Empty Then
                strCredentials = strUserEmail & ":" & strPassword
            Else
                ' If the user is not logged in, then we will let the users default browser take them to the login page
                System.Diagnostics.Process.Start("https://www.tracking-portal.example/Account/Login")
                Exit Sub
            End If

            ' Let's encode the username and password
            strCredentials = Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(strCredentials))

            ' The id value is Base64 of "email:password" in the system ANSI encoding, escaped for
            ' the query string; "a:b" becomes "YTpi" and "a:bc" becomes "YTpiYw%3D%3D".
            strUrl = strUrl & "id=" & Uri.EscapeDataString(strCredentials) & "&ReturnUrl=" & strReturnUrl

            ' Let's open the users default browser
            System.Diagnostics.Process.Start(strUrl)

        Catch ex As Exception
            ' Any failure falls back to the plain login page.
            System.Diagnostics.Process.Start("https://www.tracking-portal.example/Account/Login")
        End Try
    End Sub

    Private Sub btnSetLastEventDateTime_Click(sender As Object, e As EventArgs) Handles btnSetLastEventDateTime.Click
        ' Setting the LastEventDateTime will set the last time that the Notifications.exe was called.
        ' This date is used as a filter for the Notifications.exe calls. If a user calls it, then
        ' the Notifications.exe will only show events that happend after the last time it was called
        Try
            ' Format "s" writes the sortable form without a zone suffix, here in UTC.
            SetLastEventTime(DateTime.UtcNow.ToString("s"))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Form1.btnSetLastEventDateTime_Click- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSetMaxNumberOfEvents_Click(sender As Object, e As EventArgs) Handles btnSetMaxNumberOfEvents.Click
        ' This sets the number of events that will show up on the timer ballon
        Try
            SetMaxNumberOfEvents(10)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Form1.btnSetMaxNumberOfEvents_Click- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Hiding the icon on both close and dispose keeps it from lingering in the tray; errors are
    ''' ignored.
    ''' </summary>
    Private Sub Form1_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            trayIcon.Visible = False
            trayMenu = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            trayIcon.Visible = False
            trayMenu = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' This timer will stay active until the computer is turned off.
        ' Meaning if this form is set to hide (Visible= false), then the tick will still fire.
        _tmrNotifications.Interval = INTERVAL ' 1 mintue
        _tmrNotifications.Start()

    End Sub

    Private Function GetNotifications(ByVal strJSONData As String) As DataView
        Dim strXMLData As XmlNode
        Dim ds As DataSet = Nothing
        Dim dv As DataView = Nothing

        Try
            Try
                ' Wrapping the payload under a "root" property gives DeserializeXmlNode one root
                ' element even when the JSON is an array. Unparsable JSON returns Nothing, and the
                ' file is skipped.
                strXMLData = JsonConvert.DeserializeXmlNode("{""root"":" & strJSONData & "}", "root")
            Catch ex As Exception
                GetNotifications = Nothing
                Exit Function
            End Try

            ' Let's load the dataset
            ds = New DataSet("REST_GetNotifications")

            Try
                If strXMLData IsNot Nothing Then
                    ds.ReadXml(New XmlNodeReader(strXMLData))
                    ' With both tables, zero notification rows returns Nothing. Without them, the
                    ' first table is returned unsorted and must still hold the columns read by the
                    ' tick.
                    If ds.Tables("root") IsNot Nothing AndAlso ds.Tables("Notifications") IsNot Nothing Then
                        If ds.Tables("Notifications").Rows.Count = 0 Then
                            Return Nothing
                        Else
                            ds.Tables("Notifications").Columns("Date").SetOrdinal(0)
                            dv = New DataView
                            dv.Table = ds.Tables("Notifications")
                            ' Columns read from XML are strings, so this orders by text, and the
                            ' first row is the lowest Date text.
                            dv.Sort = "Date ASC"
                            Return dv
                        End If
                    Else
                        dv = New DataView
                        dv.Table = ds.Tables(0)
                        Return dv
                    End If
                End If
            Catch ex As Exception
                GetNotifications = Nothing
                Exit Function
            End Try
        Catch ex As Exception
            GetNotifications = Nothing
        End Try

    End Function

    Private Sub _tmrNotifications_Tick(sender As Object, e As EventArgs) Handles _tmrNotifications.Tick

        ' This function is used to look at the TEMP folder of the current user.
        ' if there is anything in it, then it will display and delete it.
        ' This is done so that every file is only displayed to the user once.


        ' This checks to see if the notifications is hidden. If it is hidden, then it will be displayed 2 mintues after the
        ' Hide button is clicked
        If Date.Compare(Date.Now, dtmHideNotification) < 0 Then
            ' While hidden, the tick does nothing and leaves files on disk; any that age past two
            ' minutes meanwhile are deleted unread on a later tick.
            Exit Sub
        End If

        Const NOTIFICATION_API As String = "https://www.tracking-portal.example/webapi/api/v3/emails/Notifications"
        Dim strJSONData As String = String.Empty
        Dim strFileCheck() As String = Nothing
        Dim objStream As Stream = Nothing
        Dim dv As DataView
        Dim strSubject As String = String.Empty
        Dim strDate As String = String.Empty
        Dim strContent As String = String.Empty
        Dim strRecipients As String = String.Empty
        Dim strSendID As String = String.Empty
        Dim strLinkClicked As String = String.Empty
        Dim strNumOpens As String = String.Empty
        Dim strNumClicks As String = String.Empty
        Dim bContinue As Boolean = False

        Dim u As Uri = New Uri(NOTIFICATION_API)

        Try

            If Not Directory.Exists(GetTempFolder() & "Veldebex\EmailCaddie\Notifications") Then
                CreateNotificationsInTempFolders()
            End If
            strFileCheck = Directory.GetFiles(GetTempFolder() & "Veldebex\EmailCaddie\Notifications")

            ' Let's sort the files
            Array.Sort(strFileCheck)

            ' Let's see if there are any notification files
            If strFileCheck.Count > 0 Then

                ' If the file was created more than two minutes ago, then we will just delete it and not display it
                For i As Integer = 0 To strFileCheck.Count - 1
                    ' Local creation time is compared with local now; a file older than two
                    ' minutes is deleted without being shown.
                    If File.GetCreationTime(strFileCheck(i)) < DateTime.Now.AddMinutes(-2) Then
                        File.Delete(strFileCheck(i))
                        Continue For
                    End If
                    strJSONData = File.ReadAllText(strFileCheck(i))
                    ' The file is deleted before it is parsed, so a file that fails to parse or
                    ' display is never retried; each file is read at most once.
                    File.Delete(strFileCheck(i))
                    If strJSONData <> String.Empty Then
                        dv = GetNotifications(strJSONData)

                        If dv IsNot Nothing Then

                            ' Only the first row of the Date-sorted view is shown; any other rows
                            ' in the same file are dropped with it.
                            strSubject = dv.Item(0)("Subject")
                            strContent = Trim(dv.Item(0)("Type"))
                            strDate = dv.Item(0)("Date")
                            strRecipients = dv.Item(0)("Recipients")
                            strSendID = Trim(dv.Item(0)("EmailSendID"))
                            ' LinkClicked is the only optional column. A missing Subject, Type,
                            ' Date, Recipients, EmailSendID, NumOpens, NumClicks or EmailAddress
                            ' throws, and the catch below ends the tick.
                            If dv.Table.Columns("LinkClicked") IsNot Nothing Then
                                strLinkClicked = dv.Item(0)("LinkClicked")
                            Else
                                strLinkClicked = String.Empty
                            End If

                            strNumOpens = Trim(dv.Item(0)("NumOpens"))
                            strNumClicks = Trim(dv.Item(0)("NumClicks"))

                            ' Recipients holds a count; a non-numeric value throws here. A count
                            ' of 1 shows the address alone; any other count shows the first
                            ' address followed by "or...".
                            If CInt(strRecipients) = 1 Then
                                strRecipients = dv.Item(0)("EmailAddress")
                            Else
                                strRecipients = dv.Item(0)("EmailAddress") & " or..."
                            End If

                            ' A 30-character link becomes its first 20 characters plus "...", 23
                            ' in all.
                            If strLinkClicked.Length > 20 Then
                                strLinkClicked = strLinkClicked.Substring(0, 20) & "..."
                            End If

                            ' "M" leaves the whole tick, not just this file, so later files wait
                            ' for the next tick and may expire first. Any other code keeps its raw
                            ' text, and neither content branch below sets a message.
                            Select Case strContent
                                Case "O"
                                    strContent = "Opened"
                                Case "C"
                                    strContent = "Clicked"
                                Case "M"
                                    Exit Sub
                            End Select

                            ' Let's instantiate a new nofitication dialog
                            Dim objNotificationDialog As New DiffuseDlg.Notification


                            ' Let's set the subject
                            objNotificationDialog.lblSubject.Text = IIf(strSubject = String.Empty, "[No Subject]", strSubject)


                            ' Let's set the Email SendID
                            objNotificationDialog.EmailSendID = strSendID

                            ' Let's set the Icon that appears at the left of the notificaion
                            objNotificationDialog.pctIcon.Visible = True

                            ' Let's set the users username that is used just in case that the user wants to reply to the email from email caddie
                            objNotificationDialog.UserName = GetUserEmail()

                            ' Let's set the users password that is used just in case that the user wants to reply to the email from email caddie
                            objNotificationDialog.Password = GetUserPassword()

                            ' Let's set the content
                            If strContent <> String.Empty Then

                                If Trim(strContent) = "Opened" Then
                                    objNotificationDialog.pctBox.Image = My.Resources.glyphicons_52_eye_open
                                    ' Date text goes through VB's culture-dependent string-to-Date
                                    ' conversion, is treated as UTC and shifted to local time,
                                    ' which EventTimeAgo expects.
                                    objNotificationDialog.lblContent.Text = strRecipients & " has " & strContent.ToLower & " this " & Me.EventTimeAgo(TimeZone.CurrentTimeZone.ToLocalTime(strDate))
                                End If

                                If Trim(strContent) = "Clicked" Then
                                    objNotificationDialog.pctBox.Image = My.Resources.glyphicons_51_link
                                    objNotificationDialog.lblContent.Text = strRecipients & " has clicked on " & strLinkClicked & " " & Me.EventTimeAgo(TimeZone.CurrentTimeZone.ToLocalTime(strDate))
                                End If

                            End If


                            ' Let's set the numbers at the bottom of the opener and clicks
                            objNotificationDialog.lblOpens.Text = strNumOpens
                            objNotificationDialog.lbClicks.Text = strNumClicks

                            ' Let's show the dialog; the timer waits while it is open
                            _tmrNotifications.Stop()
                            objNotificationDialog.ShowDialog()
                            _tmrNotifications.Start()

                            ' If the user closed the notification temporarily, then no notification
                            ' will appear for the next two minutes
                            If objNotificationDialog.CloseTemporarily Then
                                ' Hiding pushes the hide time two minutes ahead and skips the
                                ' remaining files of this tick.
                                If objNotificationDialog.CloseTemporarily Then
                                    objNotificationDialog.Close()
                                    objNotificationDialog.Dispose()
                                    dtmHideNotification = Date.Now.AddMinutes(2)
                                    Exit Sub
                                End If
                            End If
                            objNotificationDialog.Dispose()

                        End If


                    End If
                Next


            End If

        Catch ex As Exception
            ' Any error shows a message box and ends this tick; files already deleted stay gone.
            MessageBox.Show(ex.Message, "frmNotifications._tmrNotifications_Tick- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub



    ''' <summary>
    ''' Gets the time ago (example: 1 hour ago) of a date/type datetime
    ''' </summary>
    ''' <param name="dtmEvent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property EventTimeAgo(dtmEvent As DateTime) As String
        Get
            Dim dblElapsedTime As Double = 0
            Dim strElapsedTime As String = String.Empty
            Dim strElapsedTimeAgo As String = String.Empty
            Dim intHours As Integer = 0
            Dim intMinutes As Integer = 0
            Dim intDays As Integer = 0

            Try
                ' Both sides must be local time, since Now is local. A later event gives a
                ' negative span.
                Dim ts As TimeSpan = DateTime.Now.Subtract(dtmEvent)
                ' Get the number of days if the days is not 0
                If ts.Days <> 0 Then
                    intDays = ts.Days
                    ' 1 day gives "yesterday"; 2 days gives "2 days ago".
                    If intDays > 1 Then
                        strElapsedTimeAgo = intDays & " days ago"
                    ElseIf intDays >= 1 Then
                        strElapsedTimeAgo = "yesterday"
                    Else
                        intHours = ts.Hours
                        If intHours = 1 Then
                            strElapsedTimeAgo = "1 hour ago"
                        Else
                            strElapsedTimeAgo = intHours & " hours ago"
                        End If
                    End If
                ElseIf ts.Hours <> 0 Then
                    ' Get the number of hours if the hours is not 0
                    intHours = ts.Hours
                    If intHours = 1 Then
                        strElapsedTimeAgo = "1 hour ago"
                    Else
                        strElapsedTimeAgo = intHours & " hours ago"
                    End If
                ElseIf ts.Minutes < 60 And ts.Minutes <> 0 Then
                    ' At this point hours are 0, so let's get the minutes
                    intMinutes = ts.Minutes
                    ' 3 minutes gives "few minutes ago", 7 gives "7 minutes ago"; under a minute
                    ' falls through to seconds.
                    If intMinutes < 5 Then
                        strElapsedTimeAgo = "few minutes ago"
                    Else
                        strElapsedTimeAgo = intMinutes & " minutes ago"
                    End If
                ElseIf ts.Seconds < 60 Then
                    strElapsedTimeAgo = "a few seconds ago."
                End If

            Catch ex As Exception
                dblElapsedTime = 0
                ' Any failure yields the text "error" instead of throwing into the caller's
                ' message.
                strElapsedTimeAgo = "error"
            End Try
            EventTimeAgo = strElapsedTimeAgo
        End Get

    End Property


    Private Sub trayIcon_MouseUp(sender As Object, e As MouseEventArgs) Handles trayIcon.MouseUp

        Try


            ' Only the left button opens the site; the right button shows the context menu.
            Select Case e.Button
                Case MouseButtons.Left
                    LoginToEmailCaddieWebsite()
            End Select

        Catch ex As Exception

        End Try

    End Sub
End Class
