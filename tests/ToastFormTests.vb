Public Class ToastFormTests

    <Fact>
    Public Sub SecondToastMovesFirstUpUntilItCloses()
        OnOwnThread(AddressOf ShowTwoToasts)
    End Sub

    Private Sub ShowTwoToasts()
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Using first As New ToastForm(60000, "bob@example.com", "Report", Date.Now, "O"),
              second As New ToastForm(60000, "bob@example.com", String.Empty, Date.Now, "C")
            ' ToastForm.Show first asks user32 for the foreground window, which Mono lacks, so the
            ' toasts are shown through the Form's own Show.
            DirectCast(first, Form).Show()
            Assert.Equal(New Point(area.Width - first.Width - 5, area.Height - first.Height - 5), first.Location)
            Dim intTop As Integer = first.Top

            DirectCast(second, Form).Show()
            Assert.Equal(New Point(area.Width - second.Width - 5, area.Height - second.Height - 5), second.Location)
            Assert.Equal(intTop - (second.Height + 5), first.Top)

            second.Close()
            Assert.Equal(intTop, first.Top)
        End Using
    End Sub

End Class
