' An owner-drawn, scrolling log list. Print, Info, Warning and Error add coloured HistoryItem rows
' to _Items. The collection's AddedLog event only records a pending top row in _NewScrollValue
' under a lock, and timLog_Tick later applies it to the scroll bar and repaints. vscLog.Value is
' the index of the top visible row, and Paint, GetIndex and the selection logic all read it. A
' click maps the pointer to a row with GetIndex, selects that row, and opens the row's HyperLink
' through Execute.
Imports Records.RecordsLib


Public Class Log

    ''' <summary>
    ''' The top row waiting to be applied by the timer; -1 means nothing is pending.
    ''' </summary>
    Private _NewScrollValue As Integer

    ''' <summary>
    ''' The row highlighted in LogMode and the one Execute opens.
    ''' </summary>
    Private _SelectedIndex As Integer
    <System.ComponentModel.Browsable(False)> _
    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(ByVal value As Integer)
            _SelectedIndex = value

            ' The value is clamped into the list; with no items it ends at -1.
            If _SelectedIndex < 0 Then _SelectedIndex = 0
            If _SelectedIndex >= Items.Count Then _SelectedIndex = Items.Count - 1
            If vscLog.Visible Then
                If _SelectedIndex < vscLog.Value Then
                    vscLog.Value = _SelectedIndex
                End If
                ' The selection lies below the visible window, so the view scrolls until it is the
                ' last visible row. With LargeChange 10 and selection 15, the top row becomes 15 -
                ' 10 + 1 = 6, showing rows 6 to 15.
                If _SelectedIndex >= vscLog.Value + vscLog.LargeChange Then
                    Dim newvalue As Integer = _SelectedIndex - vscLog.LargeChange + 1
                    SetValue(newvalue)
                End If
            Else
                vscLog.Value = 0
            End If

            Refresh()
        End Set
    End Property

    Private WithEvents _Items As HistoryItemCollection
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Items() As HistoryItemCollection
        Get
            Return _Items
        End Get
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ScrollHeight() As Integer
        Get
            ' The number of whole rows that fit inside the 1-pixel top and bottom border. Height
            ' 122 with a 12-pixel font gives 120 \ 12 = 10.
            Return (Me.Height - 2) \ Me.Font.Height
        End Get
    End Property


    Private _LogMode As Boolean
    Public Property LogMode() As Boolean
        Get
            Return _LogMode
        End Get
        Set(ByVal value As Boolean)
            _LogMode = value
            ' Going through the property selects the last row and scrolls it into view.
            SelectedIndex = Items.Count - 1
        End Set
    End Property

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _Items = New HistoryItemCollection

        'プロパティ 
        _LogMode = False
        _SelectedIndex = 0
        ' No scroll is pending at start-up.
        _NewScrollValue = -1

    End Sub

    Private Sub Log_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CheckDesignMode also returns True when MyPlugin or _Items is Nothing, so the timer never
        ' starts in that state.
        If CheckDesignMode() Then Return

        'タイマー
        timLog.Enabled = True

    End Sub


    Private Sub Log_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If CheckDesignMode() Then Return

        ' The scroll bar is recalculated first, because the SelectedIndex setter relies on its
        ' LargeChange and Visible to keep the last row in view.
        RefreshScrollBar()
        If Not _Items Is Nothing Then
            If _Items.Count > 0 Then
                SelectedIndex = _Items.Count - 1
            End If
        End If
    End Sub


    Private Sub Log_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Me.Cursor = Cursors.Default
        Dim index As Integer = GetIndex(e.X, e.Y)
        ' GetIndex returns -1 for a point below the last row or to the right of the row's text, so
        ' such clicks do nothing.
        If index >= 0 Then
            SelectedIndex = index
            Execute()
        End If

    End Sub

    Private Sub Log_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Me.Cursor = Cursors.Default
        Dim index As Integer = GetIndex(e.X, e.Y)
        If index >= 0 Then
            ' The hand cursor is shown only over the text of a row that has a link.
            If _Items(index).HyperLink.Length > 0 Then
                Me.Cursor = Cursors.Hand
            End If
        End If
    End Sub

    Private Sub Log_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' ホイールの移動方向と移動量を取得
        Dim wheel As Integer = CInt(e.Delta / 120)
        Dim newvalue As Integer = vscLog.Value
        newvalue -= wheel * SystemInformation.MouseWheelScrollLines

        ' The top row is capped so that the last rows fill the window. With 5 items and 10 visible
        ' rows the cap is -5, which the next check raises to 0.
        If newvalue >= _Items.Count - ScrollHeight Then
            newvalue = _Items.Count - ScrollHeight
        End If

        If newvalue < 0 Then
            newvalue = 0
        End If

        SetValue(newvalue)
    End Sub

    Private Sub Log_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If CheckDesignMode() Then Return

        With e.Graphics
            If Me.DesignMode Then Exit Sub
            If _Items Is Nothing Then Exit Sub

            Select Case PluginApp.VisualStyle
                Case Records.RecordsLib.PluginApp.VisualStyles.Compact
                    .Clear(MyConfig("View/Colors/LogBackground").GetColor)

                    Dim penDark As New Pen(PluginApp.Colors.ControlDark)
                    Dim penLight As New Pen(PluginApp.Colors.ControlLightLight)
                    e.Graphics.DrawLine(penDark, 0, 0, Me.Width - 1, 0)
                    e.Graphics.DrawLine(penDark, 0, 0, 0, Me.Height - 1)
                    e.Graphics.DrawLine(penLight, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
                    e.Graphics.DrawLine(penLight, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
                    penDark.Dispose()
                    penLight.Dispose()
                Case Records.RecordsLib.PluginApp.VisualStyles.Old
                    .Clear(MyConfig("View/Colors/LogBackground").GetColor)
                    Using penOld As New Pen(PluginApp.Colors.ControlDark)
                        e.Graphics.DrawRectangle(penOld, 0, 0, Me.Width - 1, Me.Height - 1)
                    End Using
                Case Records.RecordsLib.PluginApp.VisualStyles.Vista, Records.RecordsLib.PluginApp.VisualStyles.VistaDark
                    PluginApp.Utils.DrawVistaRectangele(e.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), PluginUtils.DVRType.DVR_MESH2, PluginUtils.DVRBorder.All, MyConfig("View/Colors/LogBackground").GetColor.ToArgb)
            End Select

            ' Rows start at 1 to leave room for the top border line.
            Dim Y As Integer = 1

            Dim idx As Integer = vscLog.Value
            If idx < 0 Then idx = 0
            ' Drawing stops at the end of the list or when another full row would overlap the
            ' bottom border.
            While idx < _Items.Count AndAlso Y <= Me.Height - Me.FontHeight - 1

                With _Items(idx)
                    Dim textColor As System.Drawing.Color
                    ' The highlight is drawn only in LogMode; otherwise each row uses its own
                    ' colour.
                    If Me.LogMode And idx = _SelectedIndex Then
                        textColor = MyConfig("View/Colors/LogSelected").GetColor
                        Using selBrush As New SolidBrush(MyConfig("View/Colors/LogSelectedBackground").GetColor)
                            e.Graphics.FillRectangle(selBrush, 1, Y, Me.Width - 2, Me.FontHeight)
                        End Using
                    Else
                        textColor = .Color
                    End If

                    Dim brush As New SolidBrush(textColor)
                    Dim pen As New Pen(textColor)

                    Dim style As FontStyle = FontStyle.Regular
                    If .Bold Then style = style Or FontStyle.Bold
                    ' The same font style is rebuilt in GetIndex, so hit-testing measures the text
                    ' exactly as it is drawn here.
                    Dim font As New Font(Me.Font, style)

                    e.Graphics.DrawString(.Value, font, brush, 1, Y, StringFormat.GenericTypographic)
                    font.Dispose()
                    pen.Dispose()
                    brush.Dispose()

                    Y += Me.Font.Height

                End With
                idx += 1
            End While

        End With
    End Sub

    Private Sub vscLog_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscLog.ValueChanged
        Refresh()
    End Sub

    Private Sub timLog_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timLog.Tick


        ' The lock pairs with the one in _Items_AddedLog, so a pending value is not overwritten
        ' between being applied and being reset to -1.
        SyncLock (_Items)
            If _NewScrollValue >= 0 Then
                RefreshScrollBar()
                SetValue(_NewScrollValue)
                Refresh()
                _NewScrollValue = -1
            End If
        End SyncLock


    End Sub

    Private Sub _Items_AddedLog() Handles _Items.AddedLog
        SyncLock _Items
            ' The handler only reads the scroll bar and stores a target. If the view was at or
            ' past the bottom, the view follows the new tail: with 30 items and 10 visible rows
            ' the top row becomes 20. Otherwise the current position is kept.
            If _Items.Count > ScrollHeight And ScrollHeight > 0 Then
                If vscLog.Value >= vscLog.Maximum - ScrollHeight Then
                    _NewScrollValue = _Items.Count - ScrollHeight
                Else
                    _NewScrollValue = vscLog.Value
                End If
            Else
                ' While all items fit on screen, the view stays at the top.
                _NewScrollValue = 0
            End If
        End SyncLock


    End Sub


    ''' <summary>
    ''' Print, Info, Warning and Error differ only in the colour key and the third HistoryItem
    ''' argument. With no params the text is used as is, so braces such as "a{b}" are not parsed by
    ''' String.Format.
    ''' </summary>
    Public Function Print(ByVal format As String, ByVal ParamArray params() As Object) As HistoryItem
        Dim item As HistoryItem
        If params.Length = 0 Then
            item = New HistoryItem(format, MyConfig("View/Colors/Log").GetColor, False)
        Else
            item = New HistoryItem(String.Format(format, params), MyConfig("View/Colors/Log").GetColor, False)
        End If
        _Items.Add(item)
        Return item
    End Function

    Public Function Info(ByVal format As String, ByVal ParamArray params() As Object) As HistoryItem
        Dim item As HistoryItem
        If params.Length = 0 Then
            item = New HistoryItem(format, MyConfig("View/Colors/Info").GetColor, True)
        Else
            item = New HistoryItem(String.Format(format, params), MyConfig("View/Colors/Info").GetColor, True)
        End If
        _Items.Add(item)
        Return item
    End Function

    Public Function Warning(ByVal format As String, ByVal ParamArray params() As Object) As HistoryItem
        Dim item As HistoryItem
        If params.Length = 0 Then
            item = New HistoryItem(format, MyConfig("View/Colors/Warning").GetColor, False)
        Else
            item = New HistoryItem(String.Format(format, params), MyConfig("View/Colors/Warning").GetColor, False)
        End If
        _Items.Add(item)
        Return item
    End Function

    Public Function [Error](ByVal format As String, ByVal ParamArray params() As Object) As HistoryItem
        Dim item As HistoryItem
        If params.Length = 0 Then
            item = New HistoryItem(format, MyConfig("View/Colors/Error").GetColor, True)
        Else
            item = New HistoryItem(String.Format(format, params), MyConfig("View/Colors/Error").GetColor, True)
        End If
        _Items.Add(item)
        Return item
    End Function

    Public Sub Execute()
        If SelectedIndex >= 0 AndAlso _Items(SelectedIndex).HyperLink.Length > 0 Then

            ' LogMode is switched off while the script view runs and restored afterwards. Only the
            ' field is changed, so the selection and scroll position stay as they are.
            Dim olid = _LogMode
            _LogMode = False 'Script View 実行中は Log Modeはオフにしてあげる
            MyScript.View("Text", _Items(SelectedIndex).HyperLink, _Items(SelectedIndex).Line)
            _LogMode = olid

        End If
    End Sub


    Private Function GetIndex(ByVal x As Integer, ByVal y As Integer) As Integer
        Dim index As Integer = vscLog.Value
        ' The row comes from the top row plus the pixel offset. With FontHeight 12, top row 5 and
        ' y 30, the row is 5 + 29 \ 12 = 7.
        index += (y - 1) \ Me.FontHeight
        ' A point above the first row still maps to the top visible row.
        If index < 0 Then index = 0
        If index >= _Items.Count Then Return -1
        With _Items(index)
            Dim brush As New SolidBrush(.Color)
            Dim pen As New Pen(.Color)

            Dim style As FontStyle = FontStyle.Regular
            If .Bold Then style = style Or FontStyle.Bold
            Dim font As New Font(Me.Font, style)
            Dim g As Graphics = Me.CreateGraphics
            Dim size As SizeF = g.MeasureString(.Value, font, New Point(0, 0), StringFormat.GenericTypographic)
            g.Dispose()
            font.Dispose()
            pen.Dispose()
            brush.Dispose()
            ' A point counts as a hit only within the measured text width plus the 1-pixel left
            ' margin.
            If x < size.Width + 1 Then Return index
        End With
        Return -1
    End Function

    Private Sub RefreshScrollBar()
        If _Items Is Nothing Then Return
        If ScrollHeight <= 0 Then Return

        ' Maximum is the last item index and LargeChange is one page. With 30 items and 10 rows, a
        ' Value above 29 - 10 = 19 is lowered to 19.
        If _Items.Count > ScrollHeight Then
            vscLog.Minimum = 0
            vscLog.Maximum = Items.Count - 1
            vscLog.LargeChange = ScrollHeight
            If vscLog.Maximum - vscLog.LargeChange < vscLog.Value Then
                vscLog.Value = vscLog.Maximum - vscLog.LargeChange
            End If
            vscLog.Visible = True
        Else
            ' When everything fits, the bar is reset and hidden, and the SelectedIndex setter then
            ' pins the top row to 0.
            vscLog.Minimum = 0
            vscLog.Maximum = 0
            vscLog.Value = 0
            vscLog.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True in the designer or before the plugin and item collection exist, and the event
    ''' handlers then skip their work.
    ''' </summary>
    Private Function CheckDesignMode() As Boolean
        If Me.DesignMode Then Return True
        If MyPlugin Is Nothing Then Return True
        If _Items Is Nothing Then Return True
        Return False
    End Function



    ''' <summary>
    ''' The target is clamped into the bar's range, because ScrollBar.Value throws for values
    ''' outside Minimum to Maximum. Setting it raises ValueChanged, which repaints.
    ''' </summary>
    Private Sub SetValue(ByVal value As Integer)
        If value < vscLog.Minimum Then value = vscLog.Minimum
        If value > vscLog.Maximum Then value = vscLog.Maximum
        vscLog.Value = value
    End Sub

End Class
