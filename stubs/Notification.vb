' Stand-in for the outside library DiffuseDlg, which can't be had here: Notification is the dialog
' that shows one notification, with a Hide button that keeps the next ones away for a while.
Namespace DiffuseDlg

    Public Class Notification
        Inherits Form

        Public lblSubject As New Label With {.Location = New Point(56, 10), .Size = New Size(304, 20), .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Public lblContent As New Label With {.Location = New Point(56, 34), .Size = New Size(304, 36)}
        Public lblOpens As New Label With {.Location = New Point(140, 80), .Size = New Size(40, 20)}
        Public lbClicks As New Label With {.Location = New Point(230, 80), .Size = New Size(40, 20)}
        Public pctIcon As New PictureBox With {.Location = New Point(10, 10), .Size = New Size(36, 36), .Visible = False}
        Public pctBox As New PictureBox With {.Location = New Point(56, 78), .Size = New Size(35, 20)}
        Public EmailSendID As String
        Public UserName As String
        Public Password As String
        Public CloseTemporarily As Boolean
        Private WithEvents btnHide As New Button With {.Location = New Point(285, 76), .Size = New Size(75, 25), .Text = "Hide"}

        Public Sub New()
            Text = "Email Caddie Notification"
            ClientSize = New Size(370, 110)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            TopMost = True
            Controls.AddRange({lblSubject, lblContent, pctIcon, pctBox, btnHide, lblOpens, lbClicks,
                New Label With {.Location = New Point(96, 80), .Size = New Size(44, 20), .Text = "Opens:"},
                New Label With {.Location = New Point(186, 80), .Size = New Size(44, 20), .Text = "Clicks:"}})
        End Sub

        Private Sub btnHide_Click(sender As Object, e As EventArgs) Handles btnHide.Click
            CloseTemporarily = True
            Close()
        End Sub
    End Class

End Namespace
