''' <summary>
''' Provides a modal color picker that lets the user choose a named system or web color from two
''' list views, or build a custom color through RGB and HSV text boxes, a hex box and clickable
''' gradient bars. All inputs meet in the shared fields _R/_G/_B and _H/_S/_V. Each edit updates one
''' model, converts it to the other with RGBtoHSV or HSVtoRGB, rewrites the dependent text boxes and
''' repaints every bar. The _UpdateMode flag is raised around each programmatic text write so the
''' matching TextChanged handlers return early instead of feeding back. The caller sets Color before
''' showing the form and reads Color and ColorName after it returns OK.
''' </summary>
Public Class ColorForm

    ''' <summary>
    ''' Current red, green and blue channels, each 0 to 255; the gradient bars also draw their
    ''' markers at these pixel columns.
    ''' </summary>
    Private _R As Integer = 0
    Private _G As Integer = 0
    Private _B As Integer = 0
    ''' <summary>
    ''' Current hue in degrees, 0 to 359, then saturation and value as whole percentages, 0 to 100.
    ''' </summary>
    Private _H As Integer = 0
    Private _S As Integer = 0
    Private _V As Integer = 0

    ''' <summary>
    ''' True while code itself writes the text boxes, so their TextChanged handlers skip
    ''' recomputing; every writer sets it back to False afterwards.
    ''' </summary>
    Private _UpdateMode As Boolean
    ''' <summary>
    ''' The chosen color; InitForm reads it on load as the starting color, and each selection or
    ''' edit replaces it.
    ''' </summary>
    Private _Color As Color
    ''' <summary>
    ''' Text of the last picked list item, or an empty string once the color has been edited by
    ''' hand.
    ''' </summary>
    Private _ColorName As String

    ''' <summary>
    ''' Set before the form loads to choose the initial color; holds the result afterwards. An unset
    ''' value is Color.Empty, whose channels are all 0, so the form then opens on black.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal Value As Color)
            Me._Color = Value
        End Set
    End Property
    Public Property ColorName() As String
        Get
            Return _ColorName
        End Get
        Set(ByVal Value As String)
            Me._ColorName = Value
        End Set
    End Property

#Region "フォームのイベント"
    ''' <summary>
    ''' Disposes each swatch bitmap held in imgColor when the form closes.
    ''' </summary>
    Private Sub ColorForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Dim i As Integer
        For i = 0 To imgColor.Images.Count - 1
            Dim img As Image = imgColor.Images(i)
            img.Dispose()
        Next

    End Sub

    ''' <summary>
    ''' Runs after the caller has had the chance to set Color, so the starting color is read here
    ''' rather than in the constructor.
    ''' </summary>
    Private Sub ColorForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()

    End Sub
#End Region

#Region "systemcolorイベント"
    ''' <summary>
    ''' A double-click confirms like the OK button, keeping whatever the selection handler last
    ''' stored in _Color and _ColorName.
    ''' </summary>
    Private Sub ColorListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvSystemColor.DoubleClick, lsvWebColor.DoubleClick
        Me.btnOK_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Loads a named color picked in either list into every input, then stores it with its name as
    ''' the result.
    ''' </summary>
    Private Sub ColorListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvSystemColor.SelectedIndexChanged, lsvWebColor.SelectedIndexChanged
        Dim lsv As ListView = CType(sender, ListView)
        ' A selection change can fire with nothing selected; returning here keeps the previous
        ' color instead of reading a missing item.
        If lsv.SelectedItems.Count <= 0 Then
            Return
        End If

        Dim newColor As Color = System.Drawing.Color.FromName(lsv.SelectedItems(0).Text)
        _UpdateMode = True
        _R = newColor.R
        _G = newColor.G
        _B = newColor.B
        ' The integer fields _S and _V pass through RGBtoHSV's Double parameters by reference and
        ' are rounded back into integers.
        RGBtoHSV(_R, _G, _B, _H, _S, _V)
        Me.txtR.Text = _R
        Me.txtG.Text = _G
        Me.txtB.Text = _B
        Me.txtH.Text = _H
        Me.txtS.Text = _S
        Me.txtV.Text = _V
        ' ORing in &HFF000000 forces the alpha byte to ff, so the hex string always has eight
        ' digits and Substring(2) keeps just the six RGB digits; e.g. Red gives ffff0000 and the
        ' box shows ff0000, while Transparent shows ffffff because its alpha is dropped.
        Dim s As String = System.Convert.ToString(newColor.ToArgb() Or &HFF000000, 16)
        Me.txtRGB.Text = s.Substring(2)
        _UpdateMode = False

        _Color = newColor
        _ColorName = lsv.SelectedItems(0).Text
    End Sub

#End Region

#Region "customcolor RGB"
    ''' <summary>
    ''' Parses the hex box as an RGB value and spreads it to the RGB and HSV boxes and bars; e.g.
    ''' "ff8000" gives R 255, G 128, B 0. Empty or unparsable text leaves newColor at FromArgb(0),
    ''' so the boxes show black.
    ''' </summary>
    Private Sub txtRGB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRGB.TextChanged
        If _UpdateMode Then
            Return
        End If
        Dim newColor As Color = System.Drawing.Color.FromArgb(0)
        If Me.txtRGB.Text.Length > 0 Then
            Try
                ' Six hex digits give a value below &H1000000, whose alpha byte is 0; only R, G
                ' and B are read from the result.
                Dim i As Integer = System.Convert.ToInt32(Me.txtRGB.Text, 16)
                newColor = System.Drawing.Color.FromArgb(i)
            Catch ex As System.Exception

            End Try
        End If
        ' Guards the R, G and B writes so their handlers do not run SetColor, which would rewrite
        ' this box.
        _UpdateMode = True
        Me.txtR.Text = newColor.R.ToString()
        Me.txtG.Text = newColor.G.ToString()
        Me.txtB.Text = newColor.B.ToString()
        _R = newColor.R.ToString()
        _G = newColor.G.ToString()
        _B = newColor.B.ToString()
        CreateHSV()
        ' Repaints the picture boxes, which Mono's Form.Refresh leaves alone inside the tab
        ' pages. txtRGB is not rewritten, so the user's typing stays as it is.
        RefreshColor()
        ' A hand-typed value no longer counts as a named color.
        _ColorName = ""
        _Color = System.Drawing.Color.FromArgb(_R, _G, _B)
        _UpdateMode = False

    End Sub
#End Region

#Region "customcolorイベント"
    ''' <summary>
    ''' Selects the whole text when a box gains focus, so typing replaces the value.
    ''' </summary>
    Private Sub txtColor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR.Enter, txtG.Enter, txtB.Enter, txtH.Enter, txtS.Enter, txtV.Enter, txtRGB.Enter, txtRGB.Enter
        Dim txt As TextBox = CType(sender, TextBox)
        If txt.TextLength <= 0 Then Return
        txt.SelectionStart = 0
        txt.SelectionLength = txt.TextLength
    End Sub

    ''' <summary>
    ''' Each channel box clamps its value, rebuilds the other model, repaints the bars and stores
    ''' the result; the R, G and B boxes rebuild HSV, while the H, S and V boxes rebuild RGB.
    ''' </summary>
    Private Sub txtR_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtR.TextChanged
        If _UpdateMode Then Return
        ' GetCode clamps to 0..255 and rewrites out-of-range text. That rewrite re-enters this
        ' handler once with the clamped value before this call goes on.
        _R = GetCode(CType(sender, TextBox), 255)
        CreateHSV()
        RefreshColor()
        SetColor()
    End Sub
    Private Sub txtG_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtG.TextChanged
        If _UpdateMode Then Return
        _G = GetCode(CType(sender, TextBox), 255)
        CreateHSV()
        RefreshColor()
        SetColor()
    End Sub
    Private Sub txtB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtB.TextChanged
        If _UpdateMode Then Return
        _B = GetCode(CType(sender, TextBox), 255)
        CreateHSV()
        RefreshColor()
        SetColor()
    End Sub
    Private Sub txtH_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtH.TextChanged
        If _UpdateMode Then Return
        _H = GetCode(CType(sender, TextBox), 359)
        CreateRGB()
        RefreshColor()
        SetColor()
    End Sub
    Private Sub txtS_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtS.TextChanged
        If _UpdateMode Then Return
        _S = GetCode(CType(sender, TextBox), 100)
        CreateRGB()
        RefreshColor()
        SetColor()
    End Sub
    Private Sub txtV_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtV.TextChanged
        If _UpdateMode Then Return
        _V = GetCode(CType(sender, TextBox), 100)
        CreateRGB()
        RefreshColor()
        SetColor()
    End Sub
#End Region
#Region "PictureBoxイベント"
    ''' <summary>
    ''' Clicking or dragging with the left button maps the mouse X to a channel value and writes it
    ''' into the box, whose TextChanged handler then does the update. MouseMove is handled too, so a
    ''' drag tracks continuously.
    ''' </summary>
    Private Sub picR_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picR.MouseDown, picR.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        ' The bar spans columns 0 to 255, so the scale is one to one; an X left of the bar clamps
        ' to 0 and one beyond it clamps to 255.
        Me.txtR.Text = Me.GetX2(e.X, 255, 255).ToString
    End Sub

    Private Sub picG_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picG.MouseDown, picG.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        Me.txtG.Text = Me.GetX2(e.X, 255, 255).ToString
    End Sub
    Private Sub picB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picB.MouseDown, picB.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        Me.txtB.Text = Me.GetX2(e.X, 255, 255).ToString
    End Sub
    Private Sub picH_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picH.MouseDown, picH.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        ' Scales X to degrees and truncates; e.g. X 128 gives 128*359/255 = 180.2, shown as 180.
        Me.txtH.Text = Fix(Me.GetX2(e.X, 255, 359)).ToString
    End Sub
    Private Sub picS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picS.MouseDown, picS.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        ' E.g. X 200 gives 200*100/255 = 78.4, shown as 78.
        Me.txtS.Text = Fix(Me.GetX2(e.X, 255, 100)).ToString
    End Sub
    Private Sub picV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picV.MouseDown, picV.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        Me.txtV.Text = Fix(Me.GetX2(e.X, 255, 100)).ToString
    End Sub

    Private Sub picCustomColor_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picCustomColor.Paint
        Dim g As Graphics = e.Graphics
        g.Clear(Color.FromArgb(_R, _G, _B))
    End Sub
    ''' <summary>
    ''' Paints 256 one-pixel columns in which only red runs from 0 to 255 while green and blue stay
    ''' fixed, previewing each red value; a black line then marks the current red.
    ''' </summary>
    Private Sub picR_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picR.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        For i = 0 To 255
            Using p As New Pen(Color.FromArgb(i, _G, _B))
                g.DrawLine(p, i, 0, i, 23)
            End Using
        Next
        g.DrawLine(System.Drawing.Pens.Black, _R, 0, _R, 23)
    End Sub
    ''' <summary>
    ''' Paints the green bar the same way: green varies per column while red and blue stay fixed,
    ''' with the marker at _G.
    ''' </summary>
    Private Sub picB_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picG.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        For i = 0 To 255
            Using p As New Pen(Color.FromArgb(_R, i, _B))
                g.DrawLine(p, i, 0, i, 23)
            End Using
        Next
        g.DrawLine(System.Drawing.Pens.Black, _G, 0, _G, 23)
    End Sub
    ''' <summary>
    ''' Paints the blue bar the same way: blue varies per column while red and green stay fixed,
    ''' with the marker at _B.
    ''' </summary>
    Private Sub picG_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picB.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        For i = 0 To 255
            Using p As New Pen(Color.FromArgb(_R, _G, i))
                g.DrawLine(p, i, 0, i, 23)
            End Using
        Next
        g.DrawLine(System.Drawing.Pens.Black, _B, 0, _B, 23)
    End Sub
    ''' <summary>
    ''' Draws the whole hue range at full saturation and value, scaling each column 0..255 to a hue
    ''' 0..359.
    ''' </summary>
    Private Sub picH_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picH.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        For i = 0 To 255
            Using p As New Pen(HSVtoRGB(CInt(Me.GetX2(i, 255, 359)), 1, 1))
                g.DrawLine(p, i, 0, i, 23)
            End Using
        Next
        Dim x As Integer
        ' The marker maps the hue back to a column; e.g. hue 180 gives 180*255/359 = 127.8,
        ' truncated to 127.
        x = CInt(Fix(Me.GetX2(_H, 359, 255)))
        g.DrawLine(System.Drawing.Pens.Black, x, 0, x, 23)
    End Sub
    Private Sub picS_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picS.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        For i = 0 To 255
            ' Saturation runs from 0 to 1 across the columns at the current hue and value;
            ' HSVtoRGB takes fractions, hence _V / 100.
            Using p As New Pen(HSVtoRGB(_H, Me.GetX2(i, 255, 1), _V / 100))
                g.DrawLine(p, i, 0, i, 23)
            End Using
        Next
        Dim x As Integer
        x = CInt(Fix(Me.GetX2(_S, 100, 255)))
        g.DrawLine(System.Drawing.Pens.Black, x, 0, x, 23)
    End Sub
    Private Sub picV_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picV.Paint
        Dim g As Graphics = e.Graphics
        Dim i As Integer
        For i = 0 To 255
            ' Value runs from 0, which is black, at the left to 1 at the right, at the current hue
            ' and saturation.
            Using p As New Pen(HSVtoRGB(_H, _S / 100, Me.GetX2(i, 255, 1)))
                g.DrawLine(p, i, 0, i, 23)
            End Using
        Next
        Dim x As Integer
        x = CInt(Fix(Me.GetX2(_V, 100, 255)))
        g.DrawLine(System.Drawing.Pens.Black, x, 0, x, 23)
    End Sub
#End Region

#Region "btnイベント"
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Setting DialogResult on a form shown modally closes it and hands this result to the
        ' caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
#End Region

#Region "private"
    ''' <summary>
    ''' Copies the caller's Color into every input under the update guard, then fills both lists.
    ''' The handlers assume the fields match the boxes, so this must run before the user can edit.
    ''' </summary>
    Private Sub InitForm()
        '選択された色をColorプロパティから読み込む
        _UpdateMode = True
        _R = _Color.R
        _G = _Color.G
        _B = _Color.B
        Me.RGBtoHSV(_R, _G, _B, _H, _S, _V)
        Me.txtR.Text = _R
        Me.txtG.Text = _G
        Me.txtB.Text = _B
        Me.txtH.Text = _H
        Me.txtS.Text = _S
        Me.txtV.Text = _V
        ' Color.Empty has ToArgb 0, so in that case the box shows 000000.
        Dim s As String = System.Convert.ToString(_Color.ToArgb() Or &HFF000000, 16)
        Me.txtRGB.Text = s.Substring(2)
        _UpdateMode = False

        '各色をリストビューに追加する
        AddColor(Me.lsvSystemColor, "ActiveBorder")
        AddColor(Me.lsvSystemColor, "ActiveCaption")
        AddColor(Me.lsvSystemColor, "ActiveCaptionText")
        AddColor(Me.lsvSystemColor, "AppWorkspace")
        AddColor(Me.lsvSystemColor, "ButtonFace")
        AddColor(Me.lsvSystemColor, "ButtonHighlight")
        AddColor(Me.lsvSystemColor, "ButtonShadow")
        AddColor(Me.lsvSystemColor, "Control")
        AddColor(Me.lsvSystemColor, "ControlDark")
        AddColor(Me.lsvSystemColor, "ControlDarkDark")
        AddColor(Me.lsvSystemColor, "ControlLight")
        AddColor(Me.lsvSystemColor, "ControlLightLight")
        AddColor(Me.lsvSystemColor, "ControlText")
        AddColor(Me.lsvSystemColor, "Desktop")
        AddColor(Me.lsvSystemColor, "GradientActiveCaption")
        AddColor(Me.lsvSystemColor, "GradientInactiveCaption")
        AddColor(Me.lsvSystemColor, "GrayText")
        AddColor(Me.lsvSystemColor, "Highlight")
        AddColor(Me.lsvSystemColor, "HighlightText")
        AddColor(Me.lsvSystemColor, "HotTrack")
        AddColor(Me.lsvSystemColor, "InactiveBorder")
        AddColor(Me.lsvSystemColor, "InactiveCaption")
        AddColor(Me.lsvSystemColor, "InactiveCaptionText")
        AddColor(Me.lsvSystemColor, "Info")
        AddColor(Me.lsvSystemColor, "InfoText")
        AddColor(Me.lsvSystemColor, "Menu")
        AddColor(Me.lsvSystemColor, "MenuBar")
        AddColor(Me.lsvSystemColor, "MenuHighlight")
        AddColor(Me.lsvSystemColor, "MenuText")
        AddColor(Me.lsvSystemColor, "ScrollBar")
        AddColor(Me.lsvSystemColor, "Window")
        AddColor(Me.lsvSystemColor, "WindowFrame")
        AddColor(Me.lsvSystemColor, "WindowText")

        AddColor(Me.lsvWebColor, "AliceBlue")
        AddColor(Me.lsvWebColor, "AntiqueWhite")
        AddColor(Me.lsvWebColor, "Aqua")
        AddColor(Me.lsvWebColor, "Aquamarine")
        AddColor(Me.lsvWebColor, "Azure")
        AddColor(Me.lsvWebColor, "Beige")
        AddColor(Me.lsvWebColor, "Bisque")
        AddColor(Me.lsvWebColor, "Black")
        AddColor(Me.lsvWebColor, "BlanchedAlmond")
        AddColor(Me.lsvWebColor, "Blue")
        AddColor(Me.lsvWebColor, "BlueViolet")
        AddColor(Me.lsvWebColor, "Brown")
        AddColor(Me.lsvWebColor, "BurlyWood")
        AddColor(Me.lsvWebColor, "CadetBlue")
        AddColor(Me.lsvWebColor, "Chartreuse")
        AddColor(Me.lsvWebColor, "Chocolate")
        AddColor(Me.lsvWebColor, "Coral")
        AddColor(Me.lsvWebColor, "CornflowerBlue")
        AddColor(Me.lsvWebColor, "Cornsilk")
        AddColor(Me.lsvWebColor, "Crimson")
        AddColor(Me.lsvWebColor, "Cyan")
        AddColor(Me.lsvWebColor, "DarkBlue")
        AddColor(Me.lsvWebColor, "DarkCyan")
        AddColor(Me.lsvWebColor, "DarkGoldenrod")
        AddColor(Me.lsvWebColor, "DarkGray")
        AddColor(Me.lsvWebColor, "DarkGreen")
        AddColor(Me.lsvWebColor, "DarkKhaki")
        AddColor(Me.lsvWebColor, "DarkMagenta")
        AddColor(Me.lsvWebColor, "DarkOliveGreen")
        AddColor(Me.lsvWebColor, "DarkOrange")
        AddColor(Me.lsvWebColor, "DarkOrchid")
        AddColor(Me.lsvWebColor, "DarkRed")
        AddColor(Me.lsvWebColor, "DarkSalmon")
        AddColor(Me.lsvWebColor, "DarkSeaGreen")
        AddColor(Me.lsvWebColor, "DarkSlateBlue")
        AddColor(Me.lsvWebColor, "DarkSlateGray")
        AddColor(Me.lsvWebColor, "DarkTurquoise")
        AddColor(Me.lsvWebColor, "DarkViolet")
        AddColor(Me.lsvWebColor, "DeepPink")
        AddColor(Me.lsvWebColor, "DeepSkyBlue")
        AddColor(Me.lsvWebColor, "DimGray")
        AddColor(Me.lsvWebColor, "DodgerBlue")
        AddColor(Me.lsvWebColor, "Firebrick")
        AddColor(Me.lsvWebColor, "FloralWhite")
        AddColor(Me.lsvWebColor, "ForestGreen")
        AddColor(Me.lsvWebColor, "Fuchsia")
        AddColor(Me.lsvWebColor, "Gainsboro")
        AddColor(Me.lsvWebColor, "GhostWhite")
        AddColor(Me.lsvWebColor, "Gold")
        AddColor(Me.lsvWebColor, "Goldenrod")
        AddColor(Me.lsvWebColor, "Gray")
        AddColor(Me.lsvWebColor, "Green")
        AddColor(Me.lsvWebColor, "GreenYellow")
        AddColor(Me.lsvWebColor, "Honeydew")
        AddColor(Me.lsvWebColor, "HotPink")
        AddColor(Me.lsvWebColor, "IndianRed")
        AddColor(Me.lsvWebColor, "Indigo")
        AddColor(Me.lsvWebColor, "Ivory")
        AddColor(Me.lsvWebColor, "Khaki")
        AddColor(Me.lsvWebColor, "Lavender")
        AddColor(Me.lsvWebColor, "LavenderBlush")
        AddColor(Me.lsvWebColor, "LawnGreen")
        AddColor(Me.lsvWebColor, "LemonChiffon")
        AddColor(Me.lsvWebColor, "LightBlue")
        AddColor(Me.lsvWebColor, "LightCoral")
        AddColor(Me.lsvWebColor, "LightCyan")
        AddColor(Me.lsvWebColor, "LightGoldenrodYellow")
        AddColor(Me.lsvWebColor, "LightGray")
        AddColor(Me.lsvWebColor, "LightGreen")
        AddColor(Me.lsvWebColor, "LightPink")
        AddColor(Me.lsvWebColor, "LightSalmon")
        AddColor(Me.lsvWebColor, "LightSeaGreen")
        AddColor(Me.lsvWebColor, "LightSkyBlue")
        AddColor(Me.lsvWebColor, "LightSlateGray")
        AddColor(Me.lsvWebColor, "LightSteelBlue")
        AddColor(Me.lsvWebColor, "LightYellow")
        AddColor(Me.lsvWebColor, "Lime")
        AddColor(Me.lsvWebColor, "LimeGreen")
        AddColor(Me.lsvWebColor, "Linen")
        AddColor(Me.lsvWebColor, "Magenta")
        AddColor(Me.lsvWebColor, "Maroon")
        AddColor(Me.lsvWebColor, "MediumAquamarine")
        AddColor(Me.lsvWebColor, "MediumBlue")
        AddColor(Me.lsvWebColor, "MediumOrchid")
        AddColor(Me.lsvWebColor, "MediumPurple")
        AddColor(Me.lsvWebColor, "MediumSeaGreen")
        AddColor(Me.lsvWebColor, "MediumSlateBlue")
        AddColor(Me.lsvWebColor, "MediumSpringGreen")
        AddColor(Me.lsvWebColor, "MediumTurquoise")
        AddColor(Me.lsvWebColor, "MediumVioletRed")
        AddColor(Me.lsvWebColor, "MidnightBlue")
        AddColor(Me.lsvWebColor, "MintCream")
        AddColor(Me.lsvWebColor, "MistyRose")
        AddColor(Me.lsvWebColor, "Moccasin")
        AddColor(Me.lsvWebColor, "NavajoWhite")
        AddColor(Me.lsvWebColor, "Navy")
        AddColor(Me.lsvWebColor, "OldLace")
        AddColor(Me.lsvWebColor, "Olive")
        AddColor(Me.lsvWebColor, "OliveDrab")
        AddColor(Me.lsvWebColor, "Orange")
        AddColor(Me.lsvWebColor, "OrangeRed")
        AddColor(Me.lsvWebColor, "Orchid")
        AddColor(Me.lsvWebColor, "PaleGoldenrod")
        AddColor(Me.lsvWebColor, "PaleGreen")
        AddColor(Me.lsvWebColor, "PaleTurquoise")
        AddColor(Me.lsvWebColor, "PaleVioletRed")
        AddColor(Me.lsvWebColor, "PapayaWhip")
        AddColor(Me.lsvWebColor, "PeachPuff")
        AddColor(Me.lsvWebColor, "Peru")
        AddColor(Me.lsvWebColor, "Pink")
        AddColor(Me.lsvWebColor, "Plum")
        AddColor(Me.lsvWebColor, "PowderBlue")
        AddColor(Me.lsvWebColor, "Purple")
        AddColor(Me.lsvWebColor, "Red")
        AddColor(Me.lsvWebColor, "RosyBrown")
        AddColor(Me.lsvWebColor, "RoyalBlue")
        AddColor(Me.lsvWebColor, "SaddleBrown")
        AddColor(Me.lsvWebColor, "Salmon")
        AddColor(Me.lsvWebColor, "SandyBrown")
        AddColor(Me.lsvWebColor, "SeaGreen")
        AddColor(Me.lsvWebColor, "SeaShell")
        AddColor(Me.lsvWebColor, "Sienna")
        AddColor(Me.lsvWebColor, "Silver")
        AddColor(Me.lsvWebColor, "SkyBlue")
        AddColor(Me.lsvWebColor, "SlateBlue")
        AddColor(Me.lsvWebColor, "SlateGray")
        AddColor(Me.lsvWebColor, "Snow")
        AddColor(Me.lsvWebColor, "SpringGreen")
        AddColor(Me.lsvWebColor, "SteelBlue")
        AddColor(Me.lsvWebColor, "Tan")
        AddColor(Me.lsvWebColor, "Teal")
        AddColor(Me.lsvWebColor, "Thistle")
        AddColor(Me.lsvWebColor, "Tomato")
        AddColor(Me.lsvWebColor, "Transparent")
        AddColor(Me.lsvWebColor, "Turquoise")
        AddColor(Me.lsvWebColor, "Violet")
        AddColor(Me.lsvWebColor, "Wheat")
        AddColor(Me.lsvWebColor, "White")
        AddColor(Me.lsvWebColor, "WhiteSmoke")
        AddColor(Me.lsvWebColor, "Yellow")
        AddColor(Me.lsvWebColor, "YellowGreen")
    End Sub

    ''' <summary>
    ''' Draws a 16 by 16 swatch of the named color with a black border and stores it in imgColor
    ''' under the color name. It then adds a list item that refers to the swatch by that key.
    ''' </summary>
    Private Sub AddColor(ByVal lsv As ListView, ByVal text As String)

        Dim bmp As New Bitmap(16, 16, System.Drawing.Imaging.PixelFormat.Format24bppRgb)

        Dim g As Graphics = Graphics.FromImage(bmp)

        g.Clear(Color.FromName(text))

        ' A 15 by 15 rectangle drawn from 0,0 covers pixels 0 through 15, so the border lies on
        ' the bitmap's outermost pixels.
        g.DrawRectangle(Pens.Black, 0, 0, 15, 15)
        g.Dispose()

        imgColor.Images.Add(text, bmp)

        Dim lvi As New ListViewItem(text)

        lvi.ImageKey = text

        lsv.Items.Add(lvi)

    End Sub

    ''' <summary>
    ''' Converts 0..255 channels to a hue in degrees plus saturation and value in percent, taking
    ''' the hue from the sector of the largest channel. E.g. 255, 0, 128: max is R and d is 255, so
    ''' H = 60*(-128)/255 = -30.1, stored as -30 and raised to 330; S = 255/255*100 = 100 and V =
    ''' 100.
    ''' </summary>
    Private Sub RGBtoHSV(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer, ByRef H As Integer, ByRef S As Double, ByRef V As Double)
        Dim d As Double
        Dim MaxColor As Integer = System.Math.Max(System.Math.Max(R, G), B)
        Dim MinColor As Integer = System.Math.Min(System.Math.Min(R, G), B)

        d = MaxColor - MinColor

        ' A gray, with all channels equal, has no hue, so H becomes 0.
        If d <> 0 Then
            If (MaxColor = R) Then
                H = 60 * (G - B) / d
            End If
            ' When two channels tie for the maximum, the later test overwrites H; for 255, 255, 0
            ' both tests give 60.
            If (MaxColor = G) Then
                H = 60 * (B - R) / d + 120
            End If
            If (MaxColor = B) Then
                H = 60 * (R - G) / d + 240
            End If
        Else
            H = 0
        End If

        ' VB's Mod keeps the sign of the dividend, so a negative hue still needs the +360 below.
        H = H Mod 360

        If (H < 0) Then
            H = H + 360
        End If

        ' Black has MaxColor 0, so saturation is set to 0 instead of dividing by zero.
        If MaxColor <> 0 Then
            S = d / MaxColor * 100
        Else
            S = 0
        End If

        V = MaxColor / 255.0# * 100

    End Sub

    ''' <summary>
    ''' Converts a hue in degrees, with S and V as fractions 0..1, into a Color. The value i picks
    ''' one of six 60-degree sectors and f is the position inside it, with p, q and t as the low,
    ''' falling and rising levels. E.g. 330, 1, 1 gives i 5, f 0.5, p 0 and q 0.5, so r is 255, g is
    ''' 0 and b is CInt(127.5) = 128.
    ''' </summary>
    Private Function HSVtoRGB(ByVal H As Integer, ByVal S As Double, ByVal V As Double) As Color
        Dim r As Integer, g As Integer, b As Integer
        Dim i As Integer = CInt(Fix(H / 60 Mod 6))
        Dim f As Double = H / 60 - i

        Dim p As Double = V * (1 - S)
        Dim q As Double = V * (1 - f * S)
        Dim t As Double = V * (1 - (1 - f) * S)

        ' Scaling happens only after p, q and t exist, because their formulas need V as a
        ' fraction.
        V *= 255
        p *= 255
        q *= 255
        t *= 255

        Select Case (i)
            Case 0
                r = CInt(V)
                g = CInt(t)
                b = CInt(p)
            Case 1
                r = CInt(q)
                g = CInt(V)
                b = CInt(p)
            Case 2
                r = CInt(p)
                g = CInt(V)
                b = CInt(t)
            Case 3
                r = CInt(p)
                g = CInt(q)
                b = CInt(V)
            Case 4
                r = CInt(t)
                g = CInt(p)
                b = CInt(V)
            Case 5
                r = CInt(V)
                g = CInt(p)
                b = CInt(q)
        End Select
        Return System.Drawing.Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Reads a box as an integer clamped to 0..max. Non-numeric or empty text yields 0 and leaves
    ''' the text alone. Out-of-range text is replaced by the bound, with the caret moved to the end
    ''' so typing continues after it.
    ''' </summary>
    Private Function GetCode(ByVal ctrl As TextBox, ByVal max As Integer) As Integer
        If Not IsNumeric(ctrl.Text) Then
            Return (0)
        End If
        ' CInt rounds fractional input, e.g. "12.6" becomes 13.
        Dim i As Integer = CInt(ctrl.Text)
        If i < 0 Then
            i = 0
            ctrl.Text = i.ToString
            ctrl.SelectionStart = ctrl.TextLength
        End If
        If i > max Then
            i = max
            ctrl.Text = i.ToString
            ctrl.SelectionStart = ctrl.TextLength
        End If
        Return (i)
    End Function

    ''' <summary>
    ''' Rebuilds H, S and V from the current RGB fields and shows them without triggering the HSV
    ''' handlers.
    ''' </summary>
    Private Sub CreateHSV()
        Me.RGBtoHSV(_R, _G, _B, _H, _S, _V)
        _UpdateMode = True
        Me.txtH.Text = _H.ToString
        Me.txtS.Text = _S.ToString
        Me.txtV.Text = _V.ToString
        _UpdateMode = False
    End Sub

    ''' <summary>
    ''' Rebuilds RGB from the HSV percentages. H, S and V are whole numbers, so a round trip can
    ''' shift a channel slightly.
    ''' </summary>
    Private Sub CreateRGB()
        Dim newColor As Color = Me.HSVtoRGB(_H, _S / 100, _V / 100)
        _R = newColor.R
        _G = newColor.G
        _B = newColor.B
        _UpdateMode = True
        Me.txtR.Text = _R.ToString
        Me.txtG.Text = _G.ToString
        Me.txtB.Text = _B.ToString
        _UpdateMode = False
    End Sub

    ''' <summary>
    ''' Clamps x1 to 0..width1 and scales it linearly to 0..width2 as a Double. The same mapping
    ''' serves both pixel to value and value to pixel.
    ''' </summary>
    Private Function GetX2(ByVal x1 As Integer, ByVal width1 As Integer, ByVal width2 As Integer) As Double
        If (x1 < 0) Then
            x1 = 0
        End If
        If (x1 > width1) Then
            x1 = width1
        End If
        Return (x1 * width2) / width1
    End Function

    ''' <summary>
    ''' Each bar depends on the other channels, so all of them and the preview are repainted
    ''' together; Refresh paints at once instead of waiting for the next paint cycle.
    ''' </summary>
    Private Sub RefreshColor()
        picCustomColor.Refresh()
        picR.Refresh()
        picG.Refresh()
        picB.Refresh()
        picH.Refresh()
        picS.Refresh()
        picV.Refresh()
    End Sub


    ''' <summary>
    ''' Stores the RGB fields as the result and marks it unnamed. It writes the hex box under the
    ''' guard so txtRGB_TextChanged does not parse it again.
    ''' </summary>
    Private Sub SetColor()
        _UpdateMode = True
        _ColorName = ""
        _Color = System.Drawing.Color.FromArgb(_R, _G, _B)
        ' No alpha mask is needed here: FromArgb(r, g, b) sets alpha to 255, so the string still
        ' has eight digits starting with ff.
        Dim s As String = System.Convert.ToString(_Color.ToArgb(), 16)
        Me.txtRGB.Text = s.Substring(2)
        _UpdateMode = False
    End Sub
#End Region

End Class
