''' <summary>
''' Every open toast is kept in the shared openForms list, oldest first. The newest sits at the
''' bottom right of the primary screen.
''' </summary>
Public Class ToastForm
    Private allowFocus As Boolean = False
    Private animator As FormAnimator
    Private currentForegroundWindow As IntPtr
    Private Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As IntPtr
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Private Shared openForms As New List(Of ToastForm)

    ''' <summary>
    ''' Creates a new ToastForm.
    ''' </summary>
    ''' <param name="lifeTime">How long the form should be shown for in milliseconds.</param>
    Public Sub New(lifeTime As Integer, strRecipient As String, strSubject As String, dtmDateTime As Date, strType As String)
        ' This call is required by the designer.
        InitializeComponent()
        animator = New FormAnimator(Me)

        ' Add any initialization after the InitializeComponent() call.
        lifeTimer.Interval = lifeTime
        ' An empty subject is shown as "[No Subject]".
        lblSubject.Text = IIf(strSubject = String.Empty, "[No Subject]", strSubject)
    End Sub

    ''' <summary>
    ''' Show the form
    ''' </summary>
    Public Overloads Sub Show()
        ' Saved before showing so that Activated can hand focus back to this window.
        currentForegroundWindow = GetForegroundWindow()
        MyBase.Show()
    End Sub

    Private Sub ToastForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'change form location
        Me.Location = New Point(Screen.PrimaryScreen.WorkingArea.Width - Me.Width - 5, Screen.PrimaryScreen.WorkingArea.Height - Me.Height - 5)

        ' Go through each open form and move it up.
        For Each f In openForms
            ' Older toasts move up by this height plus a 5 pixel gap. For example, 85 + 5 = 90.
            f.Top -= Me.Height + 5
            f.ShowInTaskbar = False
        Next
        ' Add this form to the open forms list and start the timer.
        openForms.Add(Me)
        lifeTimer.Start()

        ShowInTaskbar = False
    End Sub

#Region "Form FX"
    Private Sub ToastForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Until Shown has run, activation returns focus to the saved window, so a new toast does
        ' not take focus.
        If Not allowFocus Then
            SetForegroundWindow(currentForegroundWindow)
        End If
    End Sub
    Private Sub ToastForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        allowFocus = True
        animator.Direction = FormAnimator.AnimationDirection.Left
    End Sub

    Private Sub ToastForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Only toasts opened earlier, which sit above this one, move down to close the gap. Newer
        ' toasts stay in place.
        For Each f In openForms
            If f Is Me Then Exit For
            f.Top += Me.Height + 5
        Next
        openForms.Remove(Me)
    End Sub

    Private Sub lifeTimer_Tick(sender As Object, e As EventArgs) Handles lifeTimer.Tick
        ' Fires lifeTime milliseconds after Load.
        Me.Close()
    End Sub
#End Region

End Class
