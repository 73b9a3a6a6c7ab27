''' <summary>
''' Drives Form1's notification timer one tick at a time through Tick, against JSON files that Drop
''' writes dated ten minutes back, which gives the "10 minutes ago" in the asserted wording. Every
''' Drop goes through NotificationsFolder, which empties the folder, so the files of an earlier Drop
''' are gone by then; the copy to first.json is what makes two files wait together. TickRules keeps
''' one Form1 throughout, and its order matters: a step placed after the Hide step would get no
''' dialog from Tick. In the overlap step, a 300 ms timer closes whatever dialogs are open and
''' records the most it saw at once.
''' </summary>
Public Class NotificationTests

    ''' <summary>
    ''' Drops a notification file of ten minutes ago into the notifications folder.
    ''' </summary>
    Private Function Drop(strSubject As String, strType As String, Optional strLinkClicked As String = Nothing) As String
        Dim strFile As String = NotificationsFolder() & "\" & Guid.NewGuid().ToString() & ".json"
        IO.File.WriteAllText(strFile, "{""Notifications"":[{""Date"":""" & Date.UtcNow.AddMinutes(-10).ToString("s") & """,""Subject"":""" & strSubject &
            """,""Type"":""" & strType & """,""Recipients"":""1"",""EmailSendID"":""77"",""NumOpens"":""3"",""NumClicks"":""1"",""EmailAddress"":""bob@example.com""" &
            If(strLinkClicked Is Nothing, "", ",""LinkClicked"":""" & strLinkClicked & """") & "}]}")
        Return strFile
    End Function

    <Fact>
    Public Sub TickShowsDroppedFileOnceAndDeletesIt()
        Dim strFile As String = Drop("Report", "O")
        Using form As New Form1()
            Dim dlgShown As DiffuseDlg.Notification = Tick(form)

            Assert.Equal("Report", dlgShown.lblSubject.Text)
            Assert.Equal("bob@example.com has opened this 10 minutes ago", dlgShown.lblContent.Text)
            Assert.Equal("3", dlgShown.lblOpens.Text)
            Assert.Equal("1", dlgShown.lbClicks.Text)
            Assert.False(IO.File.Exists(strFile))
            Assert.Null(Tick(form))
        End Using
    End Sub

    <Fact>
    Public Sub TickRules()
        Using form As New Form1()
            ' Older than two minutes: deleted unshown. Mono takes the earlier of the change and
            ' write times as the creation time.
            Dim strOld As String = Drop("Old", "O")
            IO.File.SetLastWriteTime(strOld, Date.Now.AddMinutes(-3))
            Assert.Null(Tick(form))
            Assert.False(IO.File.Exists(strOld))

            Drop(String.Empty, "O")
            Assert.Equal("[No Subject]", Tick(form).lblSubject.Text)

            Drop("Report", "C", "https://example.com/a/long/link")
            Assert.Equal("bob@example.com has clicked on https://example.com/... 10 minutes ago", Tick(form).lblContent.Text)

            ' A dialog left open past the timer's interval stands alone; the next file follows it.
            Dim tmrNotifications As Timer = Member(form, "_tmrNotifications")
            Dim strSecond As String = Drop("Second", "O")
            IO.File.Copy(strSecond, IO.Path.GetDirectoryName(strSecond) & "\first.json")
            Dim intMostOpen As Integer = 0
            Dim tmrUser As New Timer With {.Interval = 300, .Enabled = True}
            AddHandler tmrUser.Tick,
                Sub()
                    Dim dialogs As DiffuseDlg.Notification() = Application.OpenForms.OfType(Of DiffuseDlg.Notification).ToArray()
                    intMostOpen = Math.Max(intMostOpen, dialogs.Length)
                    For Each dialog In dialogs
                        dialog.Close()
                    Next
                End Sub
            tmrNotifications.Interval = 10
            tmrNotifications.Start()
            Raise(tmrNotifications, "OnTick")
            tmrNotifications.Stop()
            tmrUser.Dispose()
            Assert.Equal(1, intMostOpen)
            Assert.Empty(IO.Directory.GetFiles(IO.Path.GetDirectoryName(strSecond)))

            ' Hide keeps the next notifications away, on disk, for two minutes.
            Drop("First", "O")
            Assert.NotNull(Tick(form, blnHide:=True))
            Dim strNext As String = Drop("Next", "O")
            Assert.Null(Tick(form))
            Assert.True(IO.File.Exists(strNext))
        End Using
    End Sub

    <Fact>
    Public Sub EventTimeAgoWordings()
        Using form As New Form1()
            Assert.Equal("3 days ago", form(Date.Now.AddDays(-3)))
            Assert.Equal("yesterday", form(Date.Now.AddDays(-1)))
            Assert.Equal("1 hour ago", form(Date.Now.AddHours(-1)))
            Assert.Equal("5 hours ago", form(Date.Now.AddHours(-5)))
            Assert.Equal("few minutes ago", form(Date.Now.AddMinutes(-3)))
            Assert.Equal("7 minutes ago", form(Date.Now.AddMinutes(-7)))
            Assert.Equal("a few seconds ago.", form(Date.Now.AddSeconds(-10)))
        End Using
    End Sub

End Class
