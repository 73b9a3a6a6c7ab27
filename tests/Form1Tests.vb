''' <summary>
''' Checks Form1 through its private members, reached by reflection, and through events raised by
''' calling their protected On... methods. The tray icon tests run on a thread of their own through
''' OnOwnThread, because one shows the form and the other runs a message loop with Application.Run.
''' The View Online test makes its temp work folder current, so that each recorder script stands
''' where the address is looked up, and polls the record file for up to about five seconds before
''' asserting. The settings tests start from SetProfile or ClearSettings, since every test reads the
''' same stored settings. The working folder and the culture are put back in Finally blocks, so the
''' tests that follow see the originals.
''' </summary>
Public Class Form1Tests

    <Fact>
    Public Sub StartShowsTrayIconAndRunsTimer()
        OnOwnThread(
            Sub()
                Dim app As New EmailCaddieNotifications.My.MyApplication()
                app.GetType().GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
                Using form As Form1 = Member(app, "MainForm")
                    Dim trayIcon As NotifyIcon = Member(form, "trayIcon")
                    Assert.Equal("Email Caddie Notifications", trayIcon.Text)
                    Assert.True(trayIcon.Visible)
                    Assert.NotNull(trayIcon.Icon)
                    Assert.Equal({"View Online", "Exit"}, trayIcon.ContextMenu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))

                    form.Show()
                    Dim tmrNotifications As Timer = Member(form, "_tmrNotifications")
                    Assert.True(tmrNotifications.Enabled)
                    Assert.Equal(60000, tmrNotifications.Interval)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitEndsProgramAndHidesTrayIcon()
        OnOwnThread(
            Sub()
                Dim form As New Form1()
                Dim trayIcon As NotifyIcon = Member(form, "trayIcon")
                Dim tmrUser As New Timer With {.Interval = 100, .Enabled = True}
                AddHandler tmrUser.Tick, Sub() trayIcon.ContextMenu.MenuItems(1).PerformClick()

                Application.Run(form)

                Assert.True(form.IsDisposed)
                Assert.False(trayIcon.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ViewOnlineOpensAutoLoginOrLoginPage()
        Dim strAutoLogin As String = "https://www.tracking-portal.example/app/Account/Outlook?id=Ym9iQGV4YW1wbGUuY29tOnNlY3JldA%3D%3D&ReturnUrl=/app/email/consolidatedtimeline"
        Dim strLogin As String = "https://www.tracking-portal.example/Account/Login"
        Dim strWork As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Dim strRecord As String = strWork & "/opened"
        Dim strFolder As String = Environment.CurrentDirectory
        ' Mono's shell execute gives up once it has found xdg-open, but it first runs the URL itself
        ' when a program stands at that path in the working folder: a recorder put there for each
        ' address sees what the browser is asked to open.
        For Each strUrl In {strAutoLogin, strLogin}
            Dim strPath As String = strWork & "/" & strUrl
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strPath))
            IO.File.WriteAllText(strPath, "#!/bin/sh" & vbLf & "echo '" & strUrl & "' >> " & strRecord & vbLf)
            Process.Start("chmod", "+x """ & strPath & """").WaitForExit()
        Next
        Environment.CurrentDirectory = strWork

        Try
            Using form As New Form1()
                Dim viewOnline As MenuItem = DirectCast(Member(form, "trayIcon"), NotifyIcon).ContextMenu.MenuItems(0)

                SetProfile("bob@example.com", "secret")
                viewOnline.PerformClick()
                SetProfile("bob@example.com", String.Empty)
                viewOnline.PerformClick()

                For i As Integer = 1 To 50
                    If IO.File.Exists(strRecord) AndAlso IO.File.ReadAllLines(strRecord).Length = 2 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.Equal({strAutoLogin, strLogin}, IO.File.ReadAllLines(strRecord))
            End Using
        Finally
            Environment.CurrentDirectory = strFolder
        End Try
    End Sub

    <Fact>
    Public Sub SetLastEventDateTimeStoresUtcNowInProfile()
        SetProfile("bob@example.com", "secret")
        Using form As New Form1()
            Raise(form.btnSetLastEventDateTime, "OnClick")
            Assert.InRange(Date.Parse(GetLastEventTime()), Date.UtcNow.AddSeconds(-5), Date.UtcNow)

            ClearSettings()
            Raise(form.btnSetLastEventDateTime, "OnClick")
            Assert.Equal(DEFAULT_DATE_TIME, GetLastEventTime())
            Assert.Null(GetAllSettings(gAppName, gSectionName))
        End Using
    End Sub

    <Fact>
    Public Sub SetMaxNumberOfEventsStoresTenAndSendsIt()
        ClearSettings()
        SaveSetting(gAppName, gSectionName, "intMaxNumberOfEvents", "3")
        Using form As New Form1()
            Raise(form.btnSetMaxNumberOfEvents, "OnClick")
        End Using

        Assert.Equal(10, GetMaxNumberOfEvents())
        Assert.Contains("""intMaxNumberOfEvents"":""10""", getJSONNotificationPostData())

        ' The last event time keeps the Gregorian year and colons in any culture.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
        Try
            Assert.Matches("""dtmLastEventTime"":""" & Date.UtcNow.Year & "-\d\d-\d\dT\d\d:\d\d:\d\d""", getJSONNotificationPostData())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
