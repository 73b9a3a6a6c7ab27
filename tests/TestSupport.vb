Imports System.Security.Cryptography

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the stored profile, the notifications folder, the program's private
''' members and a timer tick with its notification dialog.
''' </summary>
Module TestSupport

    ''' <summary>
    ''' Stores a profile with its email and, unless empty, its password encrypted as Simple3Des
    ''' decrypts it.
    ''' </summary>
    Public Sub SetProfile(strEmail As String, strPassword As String)
        ClearSettings()
        SaveSetting(gAppName, gSectionName, PROFILE, "tester")
        SaveSetting(gAppName, gSectionName & "\tester", "UserEmail", strEmail)
        If strPassword <> String.Empty Then
            Dim tdes As New TripleDESCryptoServiceProvider
            Dim hash As Byte() = New SHA1CryptoServiceProvider().ComputeHash(Text.Encoding.Unicode.GetBytes("Password"))
            ReDim Preserve hash(23)
            tdes.Key = hash
            ReDim Preserve hash(7)
            tdes.IV = hash
            Dim bytes As Byte() = Text.Encoding.Unicode.GetBytes(strPassword)
            SaveSetting(gAppName, gSectionName & "\tester", "Password", Convert.ToBase64String(tdes.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length)))
        End If
    End Sub

    Public Sub ClearSettings()
        Try
            DeleteSetting(gAppName)
        Catch ex As ArgumentException
            ' nothing stored yet
        End Try
    End Sub

    ''' <summary>
    ''' The notifications folder, emptied.
    ''' </summary>
    Public Function NotificationsFolder() As String
        Dim strFolder As String = CreateNotificationsInTempFolders()
        For Each strFile In IO.Directory.GetFiles(strFolder)
            IO.File.Delete(strFile)
        Next
        Return strFolder
    End Function

    ''' <summary>
    ''' A private field or WithEvents property of the program's, or a protected property.
    ''' </summary>
    Public Function Member(obj As Object, strName As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim prop As PropertyInfo = obj.GetType().GetProperty(strName, flags)
        If prop IsNot Nothing Then Return prop.GetValue(obj)
        Return obj.GetType().GetField(strName, flags).GetValue(obj)
    End Function

    ''' <summary>
    ''' Raises an event of a control or timer as Windows does, through its protected On... method.
    ''' </summary>
    Public Sub Raise(obj As Object, strMethod As String)
        obj.GetType().GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(obj, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs the action on a thread of its own, whose message queue takes the late messages of the
    ''' windows it shows with it; throws what the action throws.
    ''' </summary>
    Public Sub OnOwnThread(action As Action)
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim thread As New Threading.Thread(
            Sub()
                Try
                    action()
                Catch ex As Exception
                    failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                End Try
            End Sub)
        thread.Start()
        Assert.True(thread.Join(20000))
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>
    ''' Runs one tick of Form1's timer and returns the notification dialog that it showed, or
    ''' Nothing. The dialog is closed by its Hide button when blnHide, else by its close box.
    ''' </summary>
    Public Function Tick(form As Form1, Optional blnHide As Boolean = False) As DiffuseDlg.Notification
        Dim dlgShown As DiffuseDlg.Notification = Nothing
        Dim tmrCloser As New Timer With {.Interval = 100}
        AddHandler tmrCloser.Tick,
            Sub()
                dlgShown = Application.OpenForms.OfType(Of DiffuseDlg.Notification).FirstOrDefault()
                If dlgShown Is Nothing Then Return
                tmrCloser.Stop()
                If blnHide Then
                    DirectCast(Member(dlgShown, "btnHide"), Button).PerformClick()
                Else
                    dlgShown.Close()
                End If
            End Sub
        Dim tmrNotifications As Timer = Member(form, "_tmrNotifications")
        tmrCloser.Start()
        Raise(tmrNotifications, "OnTick")
        ' The tick starts the timer again after its dialog; it is left stopped between ticks.
        tmrNotifications.Stop()
        tmrCloser.Dispose()
        Return dlgShown
    End Function

End Module
