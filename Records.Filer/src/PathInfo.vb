' A painted status strip that shows a path on the left and, when the control is wider than 200
' pixels, a file count and a selected size on the right. Every property setter calls Refresh, so
' any assignment repaints at once. The background, border and text colour depend on
' PluginApp.VisualStyle. InitControl runs on Load and reassigns each property to itself to trigger
' that repaint.
Imports Records.RecordsLib


Public Class PathInfo

    Private _Path As String
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True)> _
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
            Refresh()
        End Set
    End Property

    Private _SelectedCount As Integer
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True)> _
    Public Property SelectedCount() As Integer
        Get
            Return _SelectedCount
        End Get
        Set(ByVal Value As Integer)
            _SelectedCount = Value
            Refresh()
        End Set
    End Property

    Private _SelectedSize As Long
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True)> _
    Public Property SelectedSize() As Long
        Get
            Return _SelectedSize
        End Get
        Set(ByVal Value As Long)
            _SelectedSize = Value
            Refresh()
        End Set
    End Property


    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub PathInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitControl()
    End Sub


    Private Sub PathInfo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        With e.Graphics
            ' In Visual Basic, Nothing compares equal to "", so while no path is set the control
            ' draws nothing at all, not even its background.
            If _Path = "" Then Exit Sub

            Dim textColor As Color

            Select Case PluginApp.VisualStyle
                Case Records.RecordsLib.PluginApp.VisualStyles.Compact
                    .Clear(PluginApp.Colors.Control)


                    Dim penDark As New Pen(PluginApp.Colors.ControlDark) '枠線（暗い色）
                    Dim penLight As New Pen(PluginApp.Colors.ControlLightLight) '枠線（明るい色）
                    e.Graphics.DrawLine(penDark, 0, 0, Me.Width - 1, 0)       '上横線
                    e.Graphics.DrawLine(penDark, 0, 0, 0, Me.Height - 2)       '左縦線
                    e.Graphics.DrawLine(penLight, 0, Me.Height - 2, Me.Width - 1, Me.Height - 2)       '下横線
                    e.Graphics.DrawLine(penLight, Me.Width - 1, 0, Me.Width - 1, Me.Height - 2)       '右縦線
                    penDark.Dispose()
                    penLight.Dispose()

                    textColor = Color.Black

                Case Records.RecordsLib.PluginApp.VisualStyles.Old
                    textColor = Color.Black
                    .Clear(PluginApp.Colors.Control)
                    Using penBorder As New Pen(PluginApp.Colors.ControlDark)
                        e.Graphics.DrawRectangle(penBorder, 0, 0, Me.Width - 1, Me.Height - 1)
                    End Using

                Case Records.RecordsLib.PluginApp.VisualStyles.Vista
                    textColor = Color.White
                    PluginApp.Utils.DrawVistaRectangele(e.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), PluginUtils.DVRType.DVR_BAR3, PluginUtils.DVRBorder.All, 0)

                Case Records.RecordsLib.PluginApp.VisualStyles.VistaDark
                    textColor = Color.White
                    PluginApp.Utils.DrawVistaRectangele(e.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), PluginUtils.DVRType.DVR_BAR3_DARK, PluginUtils.DVRBorder.All, 0)


            End Select

            ' NoWrap with EllipsisCharacter keeps each text on one line, and text that is too long
            ' is cut with an ellipsis instead of wrapping.
            Dim strfmt As New StringFormat(StringFormat.GenericTypographic)
            strfmt.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            strfmt.Trimming = StringTrimming.EllipsisCharacter
            strfmt.LineAlignment = StringAlignment.Center

            Dim strfmtRight As New StringFormat(StringFormat.GenericTypographic)
            strfmtRight.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            strfmtRight.Trimming = StringTrimming.EllipsisCharacter
            strfmtRight.Alignment = StringAlignment.Far
            strfmtRight.LineAlignment = StringAlignment.Center


            ' Centres one text line vertically: Height 24 with a 12-pixel font gives Y = 6.
            Dim Y As Integer = CInt((Me.Height - Me.FontHeight) / 2)
            Dim X As Integer = Me.Width
            ' Placement starts at the right edge and each 76-pixel box moves left by 80, which
            ' leaves a 4-pixel gap. At width 300, the size box spans 220 to 296 and the count box
            ' spans 140 to 216.
            Dim rect As New Rectangle(X, Y, 76, Me.FontHeight)

            Dim textBrush As New SolidBrush(textColor)
            If Me.Width > 200 Then
                rect.X = rect.X - 80
                .DrawString(GetSizeText(_SelectedSize), Me.Font, textBrush, rect, strfmtRight)

                rect.X = rect.X - 80
                .DrawString(String.Format("{0} Files", _SelectedCount), Me.Font, textBrush, rect, strfmtRight)
            End If

            ' The path takes the space left of the leftmost box with a 4-pixel margin on each
            ' side. At width 300 it is 132 pixels wide. At width 200 or less no boxes are drawn,
            ' so it spans Width - 8.
            X = rect.X
            rect.X = 4
            rect.Width = X - 8
            .DrawString(_Path, Me.Font, textBrush, rect, strfmt)
            textBrush.Dispose()
        End With
    End Sub


    Private Sub PathInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    Private Sub InitControl()
        'フォーカスが来ないようにする
        Me.SetStyle(ControlStyles.Selectable, False)

        ' Each assignment goes through its setter only to repaint; the values do not change.
        SelectedCount = _SelectedCount
        SelectedSize = _SelectedSize
        Path = _Path
    End Sub


    Private Function GetSizeText(ByVal value As Long) As String
        ' The thresholds are strict, so exactly 1048576 bytes shows as "1024.0KB". 1572864 bytes
        ' shows as "1.5MB". Sizes under 1 KB show as fractions, such as "0.5KB" for 512.
        If value > 1073741824 Then
            Return String.Format("{0:###0.0}GB", value / 1073741824)
        ElseIf value > 1048576 Then
            Return String.Format("{0:###0.0}MB", value / 1048576)
        Else
            Return String.Format("{0:###0.0}KB", value / 1024)
        End If
    End Function


End Class
