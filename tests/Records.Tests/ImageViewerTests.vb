Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Windows.Forms
Imports Records.RecordsLib
Imports Viewer = Records.ImageViewer.ImageViewer

''' <summary>
''' The image viewer as the Filer opens it (Enter on an image runs View("Image")), driven through
''' its key bindings and menus.
''' </summary>
Public Class ImageViewerTests
    Shared Sub New()
        App.Start()
    End Sub

    ''' <summary>Writes a w x h image in back with a red top-left pixel.</summary>
    Private Shared Sub MakeImage(ByVal file As String, ByVal w As Integer, ByVal h As Integer, ByVal format As ImageFormat, Optional ByVal back As Integer = 100)
        Using b As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.FromArgb(back, back, back))
            End Using
            b.SetPixel(0, 0, Color.Red)
            b.Save(file, format)
        End Using
    End Sub

    ''' <summary>
    ''' Writes a 16 x 8 JPEG, red in its top-left quarter, with the EXIF block a camera writes:
    ''' Make and Orientation. (Mono's System.Drawing keeps no property items when it saves.)
    ''' </summary>
    Private Shared Sub MakeExifJpeg(ByVal file As String, ByVal orientation As Byte, Optional ByVal bigEndian As Boolean = False)
        Dim jpeg As New MemoryStream
        Using b As New Bitmap(16, 8)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.Blue)
                g.FillRectangle(Brushes.Red, 0, 0, 8, 4)
            End Using
            b.Save(jpeg, ImageFormat.Jpeg)
        End Using
        ' "Exif", then a little-endian TIFF header and one IFD of two entries: Make (ASCII, 6
        ' bytes at offset 38) and Orientation (SHORT).
        Dim exif As Byte() = {&H45, &H78, &H69, &H66, 0, 0, &H49, &H49, &H2A, 0, 8, 0, 0, 0, 2, 0,
            &HF, 1, 2, 0, 6, 0, 0, 0, 38, 0, 0, 0, &H12, 1, 3, 0, 1, 0, 0, 0, orientation, 0, 0, 0,
            0, 0, 0, 0, &H4D, &H61, &H6B, &H65, &H72, 0}
        If bigEndian Then
            ' The same block in big-endian ("MM") order: the bytes of each field turned around.
            exif(6) = &H4D : exif(7) = &H4D
            ' Taken in pairs as a start index and a byte count; each pair is reversed in place, so
            ' the first pair swaps bytes 8 and 9.
            Dim fields As Integer() = {8, 2, 10, 4, 14, 2, 16, 2, 18, 2, 20, 4, 24, 4, 28, 2, 30, 2, 32, 4, 36, 2}
            For i As Integer = 0 To fields.Length - 1 Step 2
                Array.Reverse(exif, fields(i), fields(i + 1))
            Next
        End If
        Dim data As Byte() = jpeg.ToArray()
        Using f As FileStream = IO.File.Create(file)
            ' The first two bytes of a JPEG are its start-of-image marker; the new segment is
            ' written right after them and before the rest of the encoded image.
            f.Write(data, 0, 2)
            ' FF E1 starts an APP1 segment; its two-byte big-endian length counts itself and the
            ' data, 50 + 2 = 52, which fits in the low byte.
            f.Write(New Byte() {&HFF, &HE1, 0, CByte(exif.Length + 2)}, 0, 4)
            f.Write(exif, 0, exif.Length)
            f.Write(data, 2, data.Length - 2)
        End Using
    End Sub

    ''' <summary>Changes the Filer to folder, puts the cursor on name and views it.</summary>
    Private Shared Function Open(ByVal folder As String, ByVal name As String) As Viewer
        App.Command("ChangeDirectory(""" & folder & """)")
        App.Command("SetCursorPosition(""" & name & """)")
        App.Command("View(""Image"")")
        Return App.Run(Function() CType(PluginApp.ActiveControl, Viewer))
    End Function

    ''' <summary>Presses keys in the viewer as its key bindings see them.</summary>
    Private Shared Function Key(ByVal v As Viewer, ByVal keys As Keys) As Boolean
        ' ProcessCmdKey is protected, so it is reached by reflection and called with an empty
        ' Message and the key data; the viewer's key bindings then run without a real window
        ' message, and the returned Boolean is whether the key was handled.
        Dim m As MethodInfo = GetType(Viewer).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return App.Run(Function() CBool(m.Invoke(v, New Object() {New Message, keys})))
    End Function

    ''' <summary>
    ''' Presses keys as Key does. Each modal window the keys open is handed to answer on the
    ''' program's thread, and answer must close it.
    ''' </summary>
    Private Shared Sub Key(ByVal v As Viewer, ByVal keys As Keys, ByVal answer As Action(Of Form))
        ' BeginInvoke queues the press on the main form's thread and returns at once, so this
        ' thread stays free to watch for a modal window that would otherwise keep the press from
        ' returning.
        Dim pressed As IAsyncResult = PluginApp.Form.BeginInvoke(New Func(Of Boolean)(Function() Key(v, keys)))
        ' Polls every 100 ms until the press has returned; on each pass every visible modal form
        ' other than the main form goes to answer, so a window answer leaves open is handed to it
        ' again on the next pass.
        Do Until pressed.IsCompleted
            Threading.Thread.Sleep(100)
            For Each f As Form In App.Run(Function() Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot PluginApp.Form AndAlso x.Modal AndAlso x.Visible).ToList())
                App.Run(Sub() answer(f))
            Next
        Loop
        ' EndInvoke finishes the call started by BeginInvoke and raises here any exception the
        ' press threw, so a failing key press fails the test.
        PluginApp.Form.EndInvoke(pressed)
    End Sub

    ''' <summary>Closes the viewer (Esc; the first one leaves full screen).</summary>
    Private Shared Sub Close(ByVal v As Viewer)
        ' At most two Escapes are sent, and the loop stops as soon as the viewer is disposed; a
        ' viewer that is not full screen closes on the first, and no key is sent to a disposed
        ' control.
        For i As Integer = 1 To 2
            If App.Run(Function() v.IsDisposed) Then Exit For
            Key(v, Keys.Escape)
        Next
    End Sub

    ''' <summary>A copy of the bitmap the viewer works on.</summary>
    Private Shared Function Shown(ByVal v As Viewer) As Bitmap
        ' _Bitmap is private and read by reflection; wrapping it in New Bitmap gives the test its
        ' own pixels, which later keys that change the viewer's bitmap do not alter.
        Dim f As FieldInfo = GetType(Viewer).GetField("_Bitmap", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return App.Run(Function() New Bitmap(CType(f.GetValue(v), Bitmap)))
    End Function

    ''' <summary>The picture box as it is painted on the screen.</summary>
    Private Shared Function Screen(ByVal v As Viewer) As Bitmap
        Return App.Run(Function()
                           ' DrawToBitmap renders the picture box with everything painted on it,
                           ' overlay included, which _Bitmap alone would not show.
                           Dim b As New Bitmap(v.picImageViewer.Width, v.picImageViewer.Height)
                           v.picImageViewer.DrawToBitmap(b, New Rectangle(0, 0, b.Width, b.Height))
                           Return b
                       End Function)
    End Function

    ''' <summary>
    ''' The zoom as the status label shows it, for example "50%"; the tests compare these strings.
    ''' </summary>
    Private Shared Function Scale(ByVal v As Viewer) As String
        Return App.Run(Function() v.tlsScale.Text)
    End Function

    Private Shared ReadOnly Property Config As Config
        Get
            ' The ImageViewer plugin's settings; tests that change one set it back in a Finally
            ' block, so later tests see the usual value.
            Return PluginApp.Plugins.FindPlugin("ImageViewer").Config
        End Get
    End Property

    ''' <summary>The size of a plugin's tab, which the viewer fills.</summary>
    Private Shared Function TabSize() As Size
        ' Measured before any viewer is open; the tests size their images as multiples or
        ' fractions of it, so the expected zoom does not depend on the window size.
        Return App.Run(Function() PluginApp.ActiveControl.ClientSize)
    End Function

    ''' <summary>Views a new w x h PNG, as MakeImage writes it, while test runs.</summary>
    Private Shared Sub ViewImage(ByVal w As Integer, ByVal h As Integer, ByVal test As Action(Of Viewer))
        ' A fresh folder holds only i.png, so Space and the arrows have no other image to move to.
        Dim folder As String = App.MakeFolder()
        MakeImage(Path.Combine(folder, "i.png"), w, h, ImageFormat.Png)
        Dim v As Viewer = Open(folder, "i.png")
        Try
            test(v)
        Finally
            ' The viewer is closed even when an assertion fails, so the next test starts from the
            ' Filer.
            Close(v)
        End Try
    End Sub

    <Fact>
    Public Sub EnterOnAnImageViewsItFittedWithNameAndSizeAndSlideShowOpensTheFolder()
        Dim box As Size = TabSize()
        Dim folder As String = App.MakeFolder()
        ' Twice the box's width and only 20 high, so fitting it halves it and the status shows
        ' 50%.
        MakeImage(Path.Combine(folder, "big.png"), box.Width * 2, 20, ImageFormat.Png)
        MakeImage(Path.Combine(folder, "small.bmp"), 40, 30, ImageFormat.Bmp)
        ' A text file with an image extension, used to check that a file that cannot be read still
        ' opens a viewer.
        File.WriteAllText(Path.Combine(folder, "broken.gif"), "no image")
        Dim v As Viewer = Open(folder, "big.png")
        Try
            Assert.Equal("big.png", App.Run(Function() v.Title))
            Assert.Equal("big.png", App.Run(Function() v.Parent.Text))
            ' "#,0" puts in group separators, so a box 800 wide gives "1,600 x
            ' 20(Format32bppArgb)"; the Bitmap written by MakeImage is 32 bpp ARGB.
            Assert.Equal(String.Format("{0:#,0} x 20(Format32bppArgb)", box.Width * 2), App.Run(Function() v.tlsSize.Text))
            ' The size label is shown in the main form's status strip and not inside the viewer.
            Assert.Contains(v.tlsSize, App.Run(Function() CType(PluginApp.Form, Records.frmMain).stsMain.Items.Cast(Of ToolStripItem).ToList()))
            Assert.Equal("50%", Scale(v))
            ' At a fitted width, the horizontal scroll range equals the picture box's width, so
            ' there is nothing to scroll.
            Assert.Equal(App.Run(Function() v.picImageViewer.Width), App.Run(Function() v.hscImageViewer.Maximum))
        Finally
            Close(v)
        End Try

        v = Open(folder, "broken.gif")
        Try
            Assert.Equal("broken.gif", App.Run(Function() v.Title))
            Assert.Equal("", App.Run(Function() v.tlsSize.Text))
            ' For the unreadable file the viewer works on a 120 x 16 message bitmap; the test only
            ' checks that some pixel in its middle row has a red value above 128.
            Dim message As Bitmap = Shown(v)
            Assert.Equal(New Size(120, 16), message.Size)
            Assert.Contains(Enumerable.Range(0, 120).Select(Function(x) message.GetPixel(x, 8).R), Function(r) r > 128)
        Finally
            Close(v)
        End Try

        ' SlideShow opens a viewer on the whole folder; the names are sorted before comparing,
        ' because the list order is not what is under test.
        App.Command("SlideShow(""ImageViewer"")")
        v = App.Run(Function() CType(PluginApp.ActiveControl, Viewer))
        Try
            ' The unreadable file is listed along with the two readable images.
            Assert.Equal({"big.png", "broken.gif", "small.bmp"}, App.Run(Function() v.Items.ConvertAll(Function(f) f.FileName).OrderBy(Function(n) n).ToArray()))
            Assert.Equal(0, App.Run(Function() v.SelectedIndex))
            Assert.Equal(App.Run(Function() v.Items(0).FileName), App.Run(Function() v.Title))
        Finally
            Close(v)
        End Try
    End Sub

    <Fact>
    Public Sub SpaceClicksAndArrowsMoveThroughTheFolderAndWrap()
        Dim folder As String = App.MakeFolder()
        For Each name As String In {"a.png", "b.png", "c.png"}
            MakeImage(Path.Combine(folder, name), 20, 10, ImageFormat.Png)
        Next
        ' Starting on the last of three files lets the first Space show the wrap to a.png.
        Dim v As Viewer = Open(folder, "c.png")
        Try
            ' OnMouseClick is protected on Control, so it is invoked by reflection with a single
            ' click at (5, 5).
            Dim click As MethodInfo = GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim press = Sub(b As MouseButtons) App.Run(Sub() click.Invoke(v.picImageViewer, New Object() {New MouseEventArgs(b, 1, 5, 5, 0)}))
            Dim title = Function() App.Run(Function() v.Title)
            Assert.Equal("c.png", title())
            ' Space and a left click go forward and Shift+Space and a right click go back, with
            ' wrapping at both ends: c, a, c, b, c, b.
            Key(v, Keys.Space)
            Assert.Equal("a.png", title())
            Key(v, Keys.Shift Or Keys.Space)
            Assert.Equal("c.png", title())
            Key(v, Keys.Shift Or Keys.Space)
            Assert.Equal("b.png", title())
            press(MouseButtons.Left)
            Assert.Equal("c.png", title())
            press(MouseButtons.Right)
            Assert.Equal("b.png", title())
            ' At a size that fits the box, Right and Down go to the next file and Left and Up to
            ' the previous one: b, c, a, c, b.
            Key(v, Keys.Right)
            Assert.Equal("c.png", title())
            Key(v, Keys.Down)
            Assert.Equal("a.png", title())
            Key(v, Keys.Left)
            Assert.Equal("c.png", title())
            Key(v, Keys.Up)
            Assert.Equal("b.png", title())
        Finally
            Close(v)
        End Try
    End Sub

    <Fact>
    Public Sub ZoomFixedScalesFitModesAndScrollingALargeImage()
        Dim box As Size = TabSize()
        ViewImage(box.Width * 2, box.Height * 2,
            Sub(v)
                Assert.Equal("50%", Scale(v))
                ' Each PageUp or PageDown changes the zoom by Common/ZoomValue, 10 points when set
                ' as the later test leaves it: 50, 60, 50, 40.
                Key(v, Keys.PageUp)
                Assert.Equal("60%", Scale(v))
                Key(v, Keys.PageDown)
                Key(v, Keys.PageDown)
                Assert.Equal("40%", Scale(v))
                App.Run(Sub() v.tlsView_Scale_200.PerformClick())
                Assert.Equal("200%", Scale(v))
                ' D2 returns to the fitted zoom of 50% after the fixed 200% chosen from the menu.
                Key(v, Keys.D2)
                Assert.Equal("50%", Scale(v))

                ' At actual size the image is centred across and shown from its top; the arrows
                ' scroll a tenth of the box.
                Key(v, Keys.D1)
                Assert.Equal("100%", Scale(v))
                ' The result is thrown away; the call is there to paint, and the painting centres
                ' the image before the scroll values are read.
                Screen(v)   ' centred when painted
                Dim across As Integer = App.Run(Function() v.hscImageViewer.Value)
                ' Centred means scrolled by half the overflow; with a box 800 wide the image is
                ' 1,600, so the value is (1,600 - 800) / 2 = 400.
                Assert.Equal(CInt((box.Width * 2 - App.Run(Function() v.picImageViewer.Width)) / 2), across)
                Assert.Equal(0, App.Run(Function() v.vscImageViewer.Value))
                Key(v, Keys.Down)
                Key(v, Keys.Right)
                ' The image is larger than the box, so here the arrows scroll instead of changing
                ' files, and the title stays i.png.
                Assert.Equal("i.png", App.Run(Function() v.Title))
                ' One Down scrolls a tenth of the box height, so a 600 high box gives 60; Right
                ' adds a tenth of the width to the centred value.
                Assert.Equal(CInt(App.Run(Function() v.picImageViewer.Height) / 10), App.Run(Function() v.vscImageViewer.Value))
                Assert.Equal(across + CInt(App.Run(Function() v.picImageViewer.Width) / 10), App.Run(Function() v.hscImageViewer.Value))
            End Sub)
    End Sub

    <Fact>
    Public Sub ZoomStepsStopAtActualSizeAndStayBetween10And800Percent()
        ViewImage(20, 10,
            Sub(v)
                Try
                    ' 800% is the top: a PageUp from there stays at 800%.
                    App.Run(Sub() v.tlsView_Scale_800.PerformClick())
                    Key(v, Keys.PageUp)
                    Assert.Equal("800%", Scale(v))
                    App.Run(Sub() v.tlsView_Scale_50.PerformClick())
                    ' From 50% five PageDowns give 40, 30, 20, 10 and 10, so 10% is the bottom.
                    For i As Integer = 1 To 5
                        Key(v, Keys.PageDown)
                    Next
                    Assert.Equal("10%", Scale(v))
                    ' Steps that cross 100% stop there.
                    Config("Common/ZoomValue").Value = 30
                    Dim steps As New List(Of String)
                    App.Run(Sub() v.tlsView_Scale_50.PerformClick())
                    For Each k As Keys In {Keys.PageUp, Keys.PageUp, Keys.PageUp}
                        Key(v, k)
                        steps.Add(Scale(v))
                    Next
                    App.Run(Sub() v.tlsView_Scale_150.PerformClick())
                    For Each k As Keys In {Keys.PageDown, Keys.PageDown, Keys.PageDown}
                        Key(v, k)
                        steps.Add(Scale(v))
                    Next
                    Assert.Equal({"80%", "100%", "130%", "120%", "100%", "70%"}, steps)
                Finally
                    ' Put back to 10, the step the other tests count on.
                    Config("Common/ZoomValue").Value = 10
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub FitModesScaleTheImageToTheBox()
        Dim box As Size = TabSize()
        Dim folder As String = App.MakeFolder()
        ' Wide is twice the box across and half its height, tall the reverse, and tiny a quarter
        ' across and an eighth high, so each fit mode has a different effect on each one.
        MakeImage(Path.Combine(folder, "wide.png"), box.Width * 2, box.Height \ 2, ImageFormat.Png)
        MakeImage(Path.Combine(folder, "tall.png"), box.Width \ 2, box.Height * 2, ImageFormat.Png)
        MakeImage(Path.Combine(folder, "tiny.png"), box.Width \ 4, box.Height \ 8, ImageFormat.Png)
        Dim v As Viewer = Open(folder, "wide.png")
        Try
            ' The scaled image size is the scroll range; fitting an axis makes it the box's.
            Dim fits = Function(k As Keys)
                           Key(v, k)
                           Return App.Run(Function() {v.hscImageViewer.Maximum - v.picImageViewer.Width, v.vscImageViewer.Maximum - v.picImageViewer.Height})
                       End Function
            ' One pixel short is allowed, for rounding when scaling.
            Dim near = Sub(expected As Integer, actual As Integer) Assert.InRange(actual, expected - 1, expected)
            ' For the wide image D2, D3 and D6 make its width the box's, while D4, D5 and D1 leave
            ' it wider, D4 at 100%.
            near(0, fits(Keys.D2)(0))
            near(0, fits(Keys.D3)(0))
            Assert.True(fits(Keys.D4)(0) > 0)
            Assert.Equal("100%", Scale(v))
            Assert.True(fits(Keys.D5)(0) > 0)
            near(0, fits(Keys.D6)(0))
            Assert.True(fits(Keys.D1)(0) > 0)

            Key(v, Keys.Space)
            Assert.Equal("tall.png", App.Run(Function() v.Title))
            ' For the tall image D4 and D2 make its height the box's, while D3 and D5 leave it
            ' taller.
            Assert.True(fits(Keys.D3)(1) > 0)
            near(0, fits(Keys.D4)(1))
            Assert.True(fits(Keys.D5)(1) > 0)
            near(0, fits(Keys.D2)(1))

            Key(v, Keys.Space)
            Assert.Equal("tiny.png", App.Run(Function() v.Title))
            ' The tiny image is enlarged by D6: a quarter of the box across becomes the box, which
            ' is 400%.
            near(0, fits(Keys.D6)(0))
            Assert.Equal("400%", Scale(v))
            ' D2 leaves the tiny image at 100%, so it shrinks large images but does not enlarge
            ' small ones.
            Key(v, Keys.D2)
            Assert.Equal("100%", Scale(v))
        Finally
            Close(v)
        End Try
    End Sub

    <Fact>
    Public Sub RotateFlipBrightnessAndMasksChangeTheShownImage()
        ViewImage(3, 2,
            Sub(v)
                ' Finds the one red pixel; Single throws if there are none or more than one, so
                ' each step also checks that nothing else turned red.
                Dim red = Function(b As Bitmap) Enumerable.Range(0, b.Width * b.Height).Where(Function(i) b.GetPixel(i Mod b.Width, i \ b.Width).ToArgb = Color.Red.ToArgb).Select(Function(i) New Point(i Mod b.Width, i \ b.Width)).Single()
                ' The red pixel starts at (0, 0) of a 3 x 2 image; R turns it to 2 x 3 with red at
                ' (1, 0), L turns it back, V moves it to (2, 0) and H to (2, 1).
                Key(v, Keys.R)
                Assert.Equal(New Size(2, 3), Shown(v).Size)
                Assert.Equal(New Point(1, 0), red(Shown(v)))
                Key(v, Keys.L)
                Assert.Equal(New Point(0, 0), red(Shown(v)))
                Key(v, Keys.V)
                Assert.Equal(New Point(2, 0), red(Shown(v)))
                Key(v, Keys.H)
                Assert.Equal(New Point(2, 1), red(Shown(v)))

                ' Shift+Up takes the grey of 100 to 110; the following Shift+Down gives 99.
                Key(v, Keys.Shift Or Keys.Up)
                Assert.Equal(Color.FromArgb(110, 110, 110), Shown(v).GetPixel(0, 0))
                Key(v, Keys.Shift Or Keys.Down)
                Assert.Equal(Color.FromArgb(99, 99, 99), Shown(v).GetPixel(0, 0))

                Key(v, Keys.F5)
                ' After Ctrl+A, pixel (1, 1) takes the active caption colour, compared without
                ' alpha, while (1, 0) keeps the grey of 100.
                Key(v, Keys.Control Or Keys.A)
                Dim caption As Color = PluginApp.Colors.ActiveCaption
                Assert.Equal(Color.FromArgb(caption.R, caption.G, caption.B), Shown(v).GetPixel(1, 1))
                Assert.Equal(Color.FromArgb(100, 100, 100), Shown(v).GetPixel(1, 0))

                Key(v, Keys.F5)
                Key(v, Keys.M)
                Assert.Equal(Color.FromArgb(100, 100, 100), Shown(v).GetPixel(0, 0))
                Key(v, Keys.F5)
                Key(v, Keys.Shift Or Keys.M)
                ' The expected colour is (455 \ 3, 200 \ 3, 200 \ 3), that is (151, 66, 66), in
                ' integer division.
                Assert.Equal(Color.FromArgb((255 + 200) \ 3, 200 \ 3, 200 \ 3), Shown(v).GetPixel(1, 0))
            End Sub)
    End Sub

    <Fact>
    Public Sub ExifOrientationIsShownUprightAndTheOverlayListsTheChosenTags()
        Dim folder As String = App.MakeFolder()
        MakeExifJpeg(Path.Combine(folder, "o4.jpg"), 4)
        MakeExifJpeg(Path.Combine(folder, "o6.jpg"), 6)
        Dim v As Viewer = Open(folder, "o4.jpg")
        Try
            ' JPEG compression blurs colours, so red is checked loosely, by the red and blue
            ' channels only.
            Dim isRed = Function(c As Color) c.R > 128 AndAlso c.B < 128
            ' Orientation 4 is the picture mirrored upside down: the red quarter goes to the bottom.
            Dim b As Bitmap = Shown(v)
            Assert.Equal(New Size(16, 8), b.Size)
            ' The red quarter covers x 0 to 7 and y 0 to 3 at first; with orientation 4 applied,
            ' (2, 6) must be red and (2, 1) not.
            Assert.True(isRed(b.GetPixel(2, 6)) AndAlso Not isRed(b.GetPixel(2, 1)))
            ' Orientation 6 is turned a quarter left: turned right, the red quarter is top right.
            Key(v, Keys.Space)
            Assert.Equal("o6.jpg", App.Run(Function() v.Title))
            b = Shown(v)
            ' A quarter turn swaps the sides, so 16 x 8 is shown as 8 x 16, with red near (6, 2)
            ' and not near (1, 2).
            Assert.Equal(New Size(8, 16), b.Size)
            Assert.True(isRed(b.GetPixel(6, 2)) AndAlso Not isRed(b.GetPixel(1, 2)))

            ' The overlay writes the Make tag in white at the top left.
            Dim text = Function() Screen(v).Clone(New Rectangle(0, 0, 200, 60), PixelFormat.Format32bppArgb)
            ' Counts pixels with brightness above 0.9; the image itself has none, being blue and
            ' red, so any such pixel is overlay text.
            Dim white = Function(s As Bitmap) Enumerable.Range(0, 200 * 60).Count(Function(i) s.GetPixel(i Mod 200, i \ 200).GetBrightness > 0.9)
            Assert.True(white(text()) > 0)
            ' F turns the overlay off; after a second F turns it on again, switching off the Make
            ' tag alone leaves nothing to draw.
            Key(v, Keys.F)
            Assert.Equal(0, white(text()))
            Key(v, Keys.F)
            Config("Exif/Switch/Make").Value = False
            Assert.Equal(0, white(text()))
        Finally
            ' Make is switched back on even when an assertion fails, so other tests keep seeing
            ' it.
            Config("Exif/Switch/Make").Value = True
            Close(v)
        End Try
    End Sub

    <Fact>
    Public Sub BigEndianExifIsTurnedAndReadAsTheLittleEndianOne()
        Dim folder As String = App.MakeFolder()
        MakeExifJpeg(Path.Combine(folder, "ii.jpg"), 6)
        MakeExifJpeg(Path.Combine(folder, "mm.jpg"), 6, True)
        ' _ExifItems is private; each item is turned into "TagName=values", and the items are
        ' joined with spaces into one string that can be compared.
        Dim field As FieldInfo = GetType(Viewer).GetField("_ExifItems", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim items = Function(x As Viewer) String.Join(" ", CType(field.GetValue(x), ExifItemCollection).Select(Function(e) e.TagName & "=" & String.Join(",", e.Value)))
        Dim v As Viewer = Open(folder, "ii.jpg")
        Try
            Dim ii As String = items(v)
            Assert.Contains("Orientation=6", ii)
            Key(v, Keys.Space)
            Assert.Equal("mm.jpg", App.Run(Function() v.Title))
            ' The big-endian file is turned by its orientation too, and gives exactly the same
            ' string of tags as the little-endian one.
            Assert.Equal(New Size(8, 16), Shown(v).Size)
            Assert.Equal(ii, items(v))
        Finally
            Close(v)
        End Try
    End Sub

    ''' <summary>Registers command as the Filer's editor of images while action runs.</summary>
    Private Shared Sub WithImageEditor(ByVal command As String, ByVal action As Action)
        Dim editors As Config = PluginApp.Plugins.FindPlugin("Filer").Config("Editors")
        ' A new Editor category with Type Image and the given Command is added to the Filer's
        ' editors, so that E on an image runs command.
        Dim editor As Config = editors.AddCategory("Editor", "@FirstItemValue", "")
        editor.Add("Type", "種類", "Image")
        editor.Add("Command", "コマンド", command)
        Try
            action()
        Finally
            ' Removed even when action throws, so later tests do not find an extra image editor.
            editors.Items.Remove(editor)
        End Try
    End Sub

    <Fact>
    Public Sub CopyReloadFullScreenEditAndCloseReselectingTheFile()
        Dim folder As String = App.MakeFolder()
        MakeImage(Path.Combine(folder, "a.png"), 2, 1, ImageFormat.Png)
        MakeImage(Path.Combine(folder, "b.png"), 30, 20, ImageFormat.Png)
        Dim reselect As Config = PluginApp.Plugins.FindPlugin("Filer").Config("Cursor/SelectAfterExitViewer")
        ' With this setting, closing the viewer puts the Filer's cursor on the file last shown; it
        ' is set back to False in the Finally block.
        reselect.Value = True
        Dim v As Viewer = Open(folder, "a.png")
        Try
            App.Run(Sub() Clipboard.Clear())
            ' Ctrl+C copies the shown image; the clipboard is cleared first, so ContainsImage can
            ' only be true because of this key.
            Key(v, Keys.Control Or Keys.C)
            Assert.True(App.Run(Function() Clipboard.ContainsImage()))

            Key(v, Keys.R)
            ' Home undoes the rotation by R, giving back the 2 x 1 size.
            Key(v, Keys.Home)
            Assert.Equal(New Size(2, 1), Shown(v).Size)

            ' Alt+Enter goes full screen by moving the viewer onto the main form; Escape moves it
            ' back to its tab page.
            Key(v, Keys.Alt Or Keys.Enter)
            Assert.True(App.Run(Function() PluginApp.Form.FullScreen AndAlso v.Parent Is PluginApp.Form))
            Key(v, Keys.Escape)
            Assert.False(App.Run(Function() PluginApp.Form.FullScreen))
            Assert.IsType(Of TabPage)(App.Run(Function() v.Parent))

            ' The editor registered for images gets the file; here it is another viewer.
            WithImageEditor("CreateViewer(""ImageViewer"")", Sub() Key(v, Keys.E))
            Dim editor As Viewer = App.Run(Function() CType(PluginApp.ActiveControl, Viewer))
            Assert.NotSame(v, editor)
            ' The registered command opened a second viewer, and it shows a.png, the file E was
            ' pressed on.
            Assert.Equal(Path.Combine(folder, "a.png"), App.Run(Function() editor.SelectedItem.FullName))
            Close(editor)

            ' After moving to b.png, one Escape closes the viewer, which is not full screen, and
            ' the Filer's cursor lands on b.png.
            Key(v, Keys.Space)
            Key(v, Keys.Escape)
            Assert.True(App.Run(Function() v.IsDisposed))
            Assert.Equal("b.png", App.Run(Function() App.Script.Current.CurrentItem.FileName))
        Finally
            reselect.Value = False
            ' Close returns at once for a viewer that is already disposed, so reaching this after
            ' the test closed it is harmless.
            Close(v)
        End Try
    End Sub

    <Fact>
    Public Sub AnErrorInACommandShowsAMessageWithAButtonAndAltCombinationsDoNotThrow()
        ViewImage(20, 10,
            Sub(v)
                ' Shift, Control and Alt combinations are pressed only to see that none of them
                ' throws.
                For Each k As Keys In {Keys.Shift Or Keys.Alt Or Keys.Enter, Keys.Control Or Keys.Alt Or Keys.Space, Keys.Shift Or Keys.Control Or Keys.Alt Or Keys.A}
                    Key(v, k)
                Next
                Dim buttons As New List(Of String)
                ' E runs the registered command, which fails here; each modal window it opens is
                ' answered by clicking its only visible button, whose text is recorded.
                WithImageEditor("ChangeDirectory(""<P>"")",
                                Sub() Key(v, Keys.E, Sub(f)
                                                         Dim ok As Button = f.Controls.OfType(Of Button).Single(Function(b) b.Visible)
                                                         buttons.Add(ok.Text)
                                                         ok.PerformClick()
                                                     End Sub))
                ' Exactly one window opened, and its one visible button said OK.
                Assert.Equal({"OK"}, buttons)
            End Sub)
    End Sub
End Class
