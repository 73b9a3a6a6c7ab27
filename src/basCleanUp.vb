Public Module basCleanUp

    Private Const WM_MOUSEMOVE As Integer = &H200

    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    Private Declare Function GetClientRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' Called as kernel32's GetTempPath is called: writes the user's temp folder, which ends with a
    ''' separator, into the start of lpBuffer and returns its length, or 0 when it does not fit in
    ''' nBufferLength characters.
    ''' </summary>
    Public Function GetTempPath(ByVal nBufferLength As Integer, ByRef lpBuffer As String) As Integer
        Dim strTempPath As String = IO.Path.GetTempPath()

        If strTempPath.Length >= nBufferLength Then
            Return (0)
        End If
        lpBuffer = strTempPath & Mid(lpBuffer, strTempPath.Length + 1)

        Return (strTempPath.Length)

    End Function

    ''' <summary>
    ''' Clears the icons that ended processes left in the notification area by moving the mouse
    ''' over each point of its toolbar. Without user32, as under Mono, nothing is cleared.
    ''' </summary>
    Public Sub RefreshTrayArea()
        Dim hWndTray As IntPtr = IntPtr.Zero
        Dim rctTray As RECT

        Try
            hWndTray = FindWindow("Shell_TrayWnd", Nothing)
            hWndTray = FindWindowEx(hWndTray, IntPtr.Zero, "TrayNotifyWnd", Nothing)
            hWndTray = FindWindowEx(hWndTray, IntPtr.Zero, "SysPager", Nothing)
            hWndTray = FindWindowEx(hWndTray, IntPtr.Zero, "ToolbarWindow32", Nothing)
            GetClientRect(hWndTray, rctTray)

            For x As Integer = rctTray.Left To rctTray.Right - 1
                For y As Integer = rctTray.Top To rctTray.Bottom - 1
                    SendMessage(hWndTray, WM_MOUSEMOVE, IntPtr.Zero, New IntPtr((y << 16) + x))
                Next
            Next
        Catch ex As Exception
            ' user32 is missing, as under Mono: the start goes on.
        End Try

    End Sub

End Module
