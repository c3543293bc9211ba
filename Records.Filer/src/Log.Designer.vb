<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Log
    Inherits System.Windows.Forms.UserControl
#Region " Windows フォーム デザイナで生成されたコード "

    'UserControl はコンポーネント クラス ファクトリのクリーンアップを実行するために
    'Dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.vscLog = New System.Windows.Forms.VScrollBar()
        Me.timLog = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'vscLog
        '
        Me.vscLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vscLog.Location = New System.Drawing.Point(432, 1)
        Me.vscLog.Maximum = 0
        Me.vscLog.Minimum = -100
        Me.vscLog.Name = "vscLog"
        Me.vscLog.Size = New System.Drawing.Size(17, 84)
        Me.vscLog.TabIndex = 2
        '
        'Log
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.vscLog)
        Me.DoubleBuffered = True
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Name = "Log"
        Me.Size = New System.Drawing.Size(450, 86)
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents timLog As System.Windows.Forms.Timer
    Friend WithEvents vscLog As System.Windows.Forms.VScrollBar

End Class
