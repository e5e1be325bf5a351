<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinWordControl = New WordLesson.WinWordControl()
        Me.SuspendLayout()
        '
        'WinWordControl
        '
        Me.WinWordControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinWordControl.Location = New System.Drawing.Point(0, 9)
        Me.WinWordControl.Margin = New System.Windows.Forms.Padding(0)
        Me.WinWordControl.Name = "WinWordControl"
        Me.WinWordControl.Size = New System.Drawing.Size(1033, 414)
        Me.WinWordControl.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1033, 423)
        Me.Controls.Add(Me.WinWordControl)
        Me.Name = "Form1"
        Me.Text = "TehilimParserForm"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WinWordControl As WordLesson.WinWordControl

End Class
