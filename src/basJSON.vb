''' <summary>
''' Builds the JSON body for the notifications request by hand with a StringBuilder, quoting each
''' value through AddQuotes.
''' </summary>
Public Module basJSON

#Region "Request and Response Json Generaor Functions"
    Public Function getJSONNotificationPostData() As String
        Dim SB As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim strLastEventTime As String = String.Empty

        Try
            Dim oneMin As New TimeSpan(0, 1, 0)
            ' The time sent is the current UTC time minus one minute, in invariant culture with no
            ' zone suffix, rather than the stored last event time; at 10:00:30 UTC it sends
            ' 09:59:30.
            strLastEventTime = Date.UtcNow.Subtract(oneMin).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)

            SB.Append("{")
            SB.Append("""dtmLastEventTime""" & ":" & AddQuotes(strLastEventTime))
            SB.Append(",")
            ' The Integer is converted implicitly to text, so the count goes out as a quoted
            ' string such as "10".
            SB.Append("""intMaxNumberOfEvents""" & ":" & AddQuotes(GetMaxNumberOfEvents))
            SB.Append("}")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "basJSON.getJSONNotificationPostData- Notifications EXE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' On an exception, whatever text was built before the failure is returned after the
        ' message box.
        Return (SB.ToString)

    End Function

    Private Function AddQuotes(strToAddQuotes As String) As String
        Return """" & strToAddQuotes & """"
    End Function

#End Region

End Module
