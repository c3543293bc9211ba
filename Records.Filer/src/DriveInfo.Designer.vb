<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DriveInfo

  Inherits System.Windows.Forms.UserControl

  Private components As System.ComponentModel.IContainer

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.SuspendLayout()
    '
    'DriveInfo
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.DoubleBuffered = True
    Me.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Margin = New System.Windows.Forms.Padding(0)
    Me.Name = "DriveInfo"
    Me.Size = New System.Drawing.Size(293, 24)
    Me.ResumeLayout(False)

  End Sub

End Class
