<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Taryag_links
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents WinWordControl1 As WordLesson.WinWordControl
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WinWordControl1 = New WordLesson.WinWordControl
        Me.SuspendLayout()
        '
        'WinWordControl1
        '
        Me.WinWordControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WinWordControl1.Location = New System.Drawing.Point(0, 0)
        Me.WinWordControl1.Name = "WinWordControl1"
        Me.WinWordControl1.Size = New System.Drawing.Size(593, 273)
        Me.WinWordControl1.TabIndex = 0
        '
        'Taryag_links
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(593, 273)
        Me.Controls.Add(Me.WinWordControl1)
        Me.Name = "Taryag_links"
        Me.Text = "Taryag Links"
        Me.ResumeLayout(False)

    End Sub

End Class
