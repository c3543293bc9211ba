' A user control that shows a drive's volume label and, when the control is wide enough, its used
' and free space, inside a strip drawn to match the host application's visual style. Setting Drive
' calls Reload, which caches the label, byte counts and display strings and then repaints. Paint
' reads only those cached strings. Resizing forces a repaint, and Load makes the control
' non-selectable.
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Imports Records.RecordsLib

Public Class DriveInfo

  <Browsable(True)> _
  <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
  Public Property Drive() As String
    Get
      Return _Drive
    End Get
    Set(ByVal value As String)
      ' Reload runs on every assignment, so setting the same path again still re-queries the
      ' drive.
      _Drive = value
      Reload()
    End Set
  End Property
  ''' <summary>
  ''' These three strings are the only values Paint draws; Reload clears them before each query.
  ''' </summary>
  Dim _Label As String = ""
  Dim _FreeText As String = ""
  Dim _UseText As String = ""

  Dim _Use As Int64 = 0
  Dim _Free As Int64 = 0
  Dim _Total As Int64 = 0
  Dim _Drive As String

  Private Sub DriveInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    InitControl()
  End Sub

  Private Sub DriveInfo_Paint(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.PaintEventArgs) _
            Handles Me.Paint

    Dim g As System.Drawing.Graphics = e.Graphics

    Dim textColor As Color
    Dim rect As Rectangle

    ' In VB, Nothing compares equal to "", so an unset drive also skips drawing, background
    ' included.
    If _Drive = "" Then Exit Sub

    Select Case PluginApp.VisualStyle
      Case PluginApp.VisualStyles.Classic
        textColor = Color.Black
        g.Clear(PluginApp.Colors.Control)

        Dim dark As New Pen(PluginApp.Colors.ControlDark)
        Dim light As New Pen(PluginApp.Colors.ControlLightLight)

        ' Dark top and left edges with light bottom and right edges give a sunken look; the bottom
        ' edge sits at Height - 2.
        e.Graphics.DrawLine(dark, 0, 0, Width - 1, 0)
        e.Graphics.DrawLine(dark, 0, 0, 0, Height - 2)

        e.Graphics.DrawLine(light, 0, Height - 2, Width - 1, Height - 2)
        e.Graphics.DrawLine(light, Width - 1, 0, Width - 1, Height - 2)
        dark.Dispose()
        light.Dispose()
      Case PluginApp.VisualStyles.Flat
        textColor = Color.Black
        g.Clear(PluginApp.Colors.Control)

        Dim dark As New Pen(PluginApp.Colors.ControlDark)

        e.Graphics.DrawRectangle(dark, 0, 0, Width - 1, Height - 1)
        dark.Dispose()
      Case PluginApp.VisualStyles.LunaBlue
        textColor = Color.White
        PluginApp.Utils.DrawVistaRectangele(g, New Rectangle(0, 0, Width, Height), PluginUtils.DVRType.Explorer, PluginUtils.DVRBorder.SingleOutLine + PluginUtils.DVRBorder.MouseOver + PluginUtils.DVRBorder.MouseDown, 0)
      Case PluginApp.VisualStyles.Metalic
        textColor = Color.White
        PluginApp.Utils.DrawVistaRectangele(g, New Rectangle(0, 0, Width, Height), PluginUtils.DVRType.ExplorerButtonsAll, PluginUtils.DVRBorder.SingleOutLine + PluginUtils.DVRBorder.MouseOver + PluginUtils.DVRBorder.MouseDown, 0)
    End Select

    Dim sfl As New StringFormat(System.Drawing.StringFormat.GenericTypographic)
    sfl.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
    sfl.Trimming = StringTrimming.EllipsisCharacter
    sfl.LineAlignment = StringAlignment.Center

    Dim sfr As New StringFormat(System.Drawing.StringFormat.GenericTypographic)
    sfr.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
    sfr.Trimming = StringTrimming.EllipsisCharacter
    sfr.Alignment = StringAlignment.Far
    sfr.LineAlignment = StringAlignment.Center

    Dim textBrush As New SolidBrush(textColor)

    ' The text row is vertically centred, e.g. Height 24 with FontHeight 13 gives y = 6 (5.5
    ' rounded to even).
    Dim y As Integer = CInt((Height - FontHeight) / 2)
    Dim x As Integer = Width
    rect = New Rectangle(x, y, 108, FontHeight)
    ' Walking left from the right edge in 112-pixel steps, Width 400 puts the free text at 288–396
    ' and the used text at 176–284. At 250 or less, neither is shown.
    If Width > 250 Then
      rect.X = rect.X - 112
      g.DrawString(_FreeText, Font, textBrush, rect, sfr)
      rect.X = rect.X - 112
      g.DrawString(_UseText, Font, textBrush, rect, sfr)
    End If

    ' The label fills from x = 4 to 4 pixels before the leftmost drawn column. With Width 400 it
    ' gets width 168; with Width 200 it gets width 192.
    x = rect.X
    rect.X = 4
    rect.Width = x - 8
    g.DrawString(_Label, Font, textBrush, rect, sfl)
    textBrush.Dispose()
    sfl.Dispose()
    sfr.Dispose()
  End Sub

  Private Sub DriveInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    Refresh()
  End Sub

  Public Sub Reload()
    _Label = ""
    _FreeText = ""
    _UseText = ""
    Dim Free As ULong
    Dim Total As ULong
    Dim Avail As ULong
    ' A Nothing drive leaves the cleared strings in place and skips the repaint.
    If _Drive IsNot Nothing Then
      Dim validator As New Records.RecordsLib.PathValidator(_Drive)
      If validator.IsLocal Then
        Dim di As DriveItem = Common.MyVFS.DriveItems.Find(_Drive)
        _Free = di.TotalFreeSpace
        _Total = di.TotalSize
        _Label = di.VolumeLabel
        _Use = di.TotalSize - di.TotalFreeSpace
        _FreeText = Common.GetSizeText(di.TotalFreeSpace) + " Free"
        _UseText = Common.GetSizeText(di.TotalSize - di.TotalFreeSpace) + " Use"
      ElseIf validator.IsNetwork Then
        If APIIO.GetDiskFreeSpaceEx(_Drive, Free, Total, Avail) Then
          _Free = CLng(Free)
          _Total = CLng(Total)
          _Use = CLng(Total - Free)

          _FreeText = Common.GetSizeText(CLng(Free)) + " Free"
          _UseText = Common.GetSizeText(CLng(Total - Free)) + " Use"
        End If
      End If
      Refresh()
    End If
  End Sub

  Private Sub InitControl()
    ' Clearing Selectable stops the control from taking focus when clicked or tabbed to.
    SetStyle(ControlStyles.Selectable, False)
  End Sub

End Class
