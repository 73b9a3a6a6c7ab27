<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to release the tray icon.
    Protected Overrides Sub Dispose(ByVal isDisposing As Boolean)
        If isDisposing Then
            ' Release the icon resource.
            trayIcon.Dispose()
        End If

        MyBase.Dispose(isDisposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnSetLastEventDateTime = New System.Windows.Forms.Button()
        Me.btnSetMaxNumberOfEvents = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnSetLastEventDateTime
        '
        Me.btnSetLastEventDateTime.Location = New System.Drawing.Point(12, 192)
        Me.btnSetLastEventDateTime.Name = "btnSetLastEventDateTime"
        Me.btnSetLastEventDateTime.Size = New System.Drawing.Size(180, 23)
        Me.btnSetLastEventDateTime.TabIndex = 3
        Me.btnSetLastEventDateTime.Text = "Set Last Event DateTime"
        Me.btnSetLastEventDateTime.UseVisualStyleBackColor = True
        '
        'btnSetMaxNumberOfEvents
        '
        Me.btnSetMaxNumberOfEvents.Location = New System.Drawing.Point(12, 221)
        Me.btnSetMaxNumberOfEvents.Name = "btnSetMaxNumberOfEvents"
        Me.btnSetMaxNumberOfEvents.Size = New System.Drawing.Size(180, 23)
        Me.btnSetMaxNumberOfEvents.TabIndex = 4
        Me.btnSetMaxNumberOfEvents.Text = "Set Max Number of Events"
        Me.btnSetMaxNumberOfEvents.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Controls.Add(Me.btnSetMaxNumberOfEvents)
        Me.Controls.Add(Me.btnSetLastEventDateTime)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSetLastEventDateTime As System.Windows.Forms.Button
    Friend WithEvents btnSetMaxNumberOfEvents As System.Windows.Forms.Button

End Class
