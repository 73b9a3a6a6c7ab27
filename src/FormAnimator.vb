''' <summary>
''' Slides its form in as it loads and out as it closes, toward Direction, through user32's
''' AnimateWindow. Without user32, as under Mono, the form shows and closes unanimated.
''' </summary>
Public Class FormAnimator

    Public Enum AnimationDirection
        Right = &H1
        Left = &H2
        Down = &H4
        Up = &H8
    End Enum

    Private Const AW_HIDE As Integer = &H10000
    Private Const AW_ACTIVATE As Integer = &H20000
    Private Const AW_SLIDE As Integer = &H40000
    Private Const DURATION As Integer = 200
    Private Declare Function AnimateWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal dwTime As Integer, ByVal dwFlags As Integer) As Boolean

    Private WithEvents animatedForm As Form

    Public Property Direction As AnimationDirection = AnimationDirection.Left

    Public Sub New(form As Form)
        animatedForm = form
    End Sub

    Private Sub animatedForm_Load(sender As Object, e As EventArgs) Handles animatedForm.Load
        Animate(AW_ACTIVATE)
    End Sub

    Private Sub animatedForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles animatedForm.FormClosing
        Animate(AW_HIDE)
    End Sub

    Private Sub Animate(intFlags As Integer)
        Try
            AnimateWindow(animatedForm.Handle, DURATION, AW_SLIDE Or Direction Or intFlags)
        Catch ex As Exception
            ' user32 is missing, as under Mono: the form goes on.
        End Try
    End Sub

End Class
