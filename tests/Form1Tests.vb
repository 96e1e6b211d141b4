' Drives the real Form1 on a real screen (Xvfb, 24-bit): plain forms of one colour stand
' somewhere else on the screen, the cursor is put over them, and the magnifier's own timer ticks
' while the test pumps its messages.
Public Class Form1Tests
    Implements IDisposable

    ' Form1 as the program shows it; this only raises its key, click and mouse events the way
    ' Windows Forms does for a user.
    Private Class UserDrivenForm1
        Inherits Form1

        ''' <summary>
        ''' Calls OnKeyDown directly, so the form gets KeyDown without having focus or real keyboard
        ''' input.
        ''' </summary>
        Sub Press(keyData As Keys)
            OnKeyDown(New KeyEventArgs(keyData))
        End Sub

        Sub ClickWindow()
            OnClick(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The location is in the magnifier's client coordinates, with one click and no wheel
        ''' delta.
        ''' </summary>
        Sub RightClickAt(location As Point)
            OnMouseDown(New MouseEventArgs(MouseButtons.Right, 1, location.X, location.Y, 0))
        End Sub
    End Class

    ''' <summary>
    ''' Every form a test shows goes here so that Dispose can close them all and no window stays on
    ''' screen for the next test.
    ''' </summary>
    Private ReadOnly shownForms As New List(Of Form)
    Private ReadOnly RedSpot As New Point(200, 550)
    Private ReadOnly BlueSpot As New Point(750, 550)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In shownForms
            f.Close()
        Next
        ' Lets the close messages be processed before the next test starts drawing.
        Pump(100)
    End Sub

    ''' <summary>
    ''' With no Application.Run, this loop dispatches the messages that make the magnifier's Windows
    ''' Forms timer tick and its windows paint. The short sleep keeps it from spinning.
    ''' </summary>
    Private Shared Sub Pump(milliseconds As Integer)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        Do While DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' A borderless form of one colour, 300 by 300, centred on the given screen point.
    Private Function ShowColour(colour As Color, centre As Point) As Form
        Dim f As New Form With {.FormBorderStyle = FormBorderStyle.None, .BackColor = colour, .StartPosition = FormStartPosition.Manual}
        ' For RedSpot (200, 550) this gives x 50 to 350 and y 400 to 700. Because the form is
        ' borderless, its client area is the full 300 by 300.
        f.Bounds = New Rectangle(centre.X - 150, centre.Y - 150, 300, 300)
        f.Show()
        shownForms.Add(f)
        Return f
    End Function

    Private Function ShowMagnifier(cursorAt As Point) As UserDrivenForm1
        ' The cursor is moved before the form is created, so the first ticks during the 600 ms
        ' pump already look at that point.
        Cursor.Position = cursorAt
        Dim magnifier As New UserDrivenForm1()
        magnifier.Show()
        shownForms.Add(magnifier)
        Pump(600)
        Return magnifier
    End Function

    Private Shared Function CentreOfView(magnifier As Form) As Integer
        Dim view = CType(magnifier.BackgroundImage, Bitmap)
        ' Compares ARGB integers because a GetPixel colour never equals a named colour such as
        ' Color.Red under Color.Equals.
        Return view.GetPixel(view.Width \ 2, view.Height \ 2).ToArgb()
    End Function

    Private Shared Function OverWindow(magnifier As Form) As Point
        ' The point (60, 60) inside the client area, in screen coordinates, puts the cursor over
        ' the magnifier itself.
        Return magnifier.PointToScreen(New Point(60, 60))
    End Function

    <Fact>
    Public Sub StartTitleShowsFactorAndFree()
        Dim magnifier = ShowMagnifier(BlueSpot)
        Assert.EndsWith("x 2 Free (ALT-X)", magnifier.Text)
    End Sub

    <Fact>
    Public Sub LiveViewMagnifiesAroundTheCursorButNotOverItself()
        ShowColour(Color.Red, RedSpot)
        Dim magnifier = ShowMagnifier(RedSpot)
        Assert.Equal(magnifier.Size, magnifier.BackgroundImage.Size)
        Assert.Equal(Color.Red.ToArgb(), CentreOfView(magnifier))

        Dim replaced = magnifier.BackgroundImage
        Pump(300)
        ' The test takes an ArgumentException from Width as the sign that a later tick has
        ' disposed the earlier bitmap.
        Assert.Throws(Of ArgumentException)(Function() replaced.Width)

        Dim view = magnifier.BackgroundImage
        Cursor.Position = OverWindow(magnifier)
        Pump(400)
        ' While the cursor is over the magnifier, no new view replaces the last one.
        Assert.Same(view, magnifier.BackgroundImage)
    End Sub

    <Fact>
    Public Sub AltXFreezesAndUnfreezesButNotOverTheWindow()
        ShowColour(Color.Red, RedSpot)
        ShowColour(Color.Blue, BlueSpot)
        Dim magnifier = ShowMagnifier(RedSpot)

        ' The Alt modifier flag is combined with the key code, as KeyEventArgs expects.
        magnifier.Press(Keys.Alt Or Keys.X)
        Cursor.Position = BlueSpot
        Pump(400)
        Assert.EndsWith("Frozen (ALT-X)", magnifier.Text)
        Assert.Equal(Color.Red.ToArgb(), CentreOfView(magnifier))

        Cursor.Position = OverWindow(magnifier)
        magnifier.Press(Keys.Alt Or Keys.X)
        Pump(400)
        Assert.EndsWith("Free (ALT-X)", magnifier.Text)
        ' The test expects ALT-X over the window to unfreeze it, with the view still red because
        ' nothing is captured over itself.
        Assert.Equal(Color.Red.ToArgb(), CentreOfView(magnifier))

        ' A second press over the window must not freeze it again.
        magnifier.Press(Keys.Alt Or Keys.X)
        Pump(400)
        Assert.EndsWith("Free (ALT-X)", magnifier.Text)

        Cursor.Position = BlueSpot
        Pump(400)
        Assert.Equal(Color.Blue.ToArgb(), CentreOfView(magnifier))
    End Sub

    <Fact>
    Public Sub MenuZoomEnlargesTheSpotUnderTheCursor()
        Dim background = ShowColour(Color.White, RedSpot)
        ' This is a 20 by 20 red square at the centre of the white form, at client 140 to 160.
        background.Controls.Add(New Panel With {.BackColor = Color.Red, .Bounds = New Rectangle(140, 140, 20, 20)})
        Dim magnifier = ShowMagnifier(RedSpot)
        Dim redAcross = Function()
                            Dim view = CType(magnifier.BackgroundImage, Bitmap)
                            ' Counts the pixels on the middle row whose green is below 100. Red
                            ' has green 0 and white has 255.
                            Return Enumerable.Range(0, view.Width).Count(Function(x) view.GetPixel(x, view.Height \ 2).G < 100)
                        End Function
        Dim atTwo = redAcross()

        magnifier.RightClickAt(New Point(100, 100))
        Assert.True(magnifier.Menu1.Visible)
        magnifier.X4ToolStripMenuItem.PerformClick()
        Pump(400)
        Assert.EndsWith("x 4 Free (ALT-X)", magnifier.Text)
        ' For example, 10 red pixels at x 2 require at least 15 at x 4, which allows for edge
        ' blending below the ideal 20.
        Assert.InRange(redAcross(), atTwo * 3 \ 2, Integer.MaxValue)
    End Sub

    <Fact>
    Public Sub ComboBoxShownByAClickSetsTheZoomAndHides()
        Dim magnifier = ShowMagnifier(BlueSpot)
        magnifier.ClickWindow()
        Assert.True(magnifier.cmbo1.Visible)

        magnifier.cmbo1.SelectedItem = "3"
        Pump(300)
        Assert.EndsWith("x 3 Free (ALT-X)", magnifier.Text)
        Assert.False(magnifier.cmbo1.Visible)
    End Sub

    <Fact>
    Public Sub CopyPutsTheViewOnTheClipboardOnceOneIsCaptured()
        Clipboard.Clear()
        Dim magnifier = ShowMagnifier(New Point(120, 120))
        Cursor.Position = OverWindow(magnifier)
        Pump(300)
        magnifier.CopyToClipboadToolStripMenuItem.PerformClick()
        ' Until the cursor has rested on the red form, the test expects Copy to leave the cleared
        ' clipboard empty.
        Assert.False(Clipboard.ContainsImage())

        ShowColour(Color.Red, RedSpot)
        Cursor.Position = RedSpot
        Pump(400)
        magnifier.CopyToClipboadToolStripMenuItem.PerformClick()
        Assert.True(Clipboard.ContainsImage())
    End Sub

    ' Answers the save dialog while it is open: types the name into its file-name box and presses
    ' Save, or presses Cancel when the name is Nothing.
    Private Shared Sub SaveThroughDialog(magnifier As UserDrivenForm1, fileName As String)
        ' PerformClick below opens a modal dialog, and that dialog's message loop keeps
        ' dispatching this timer's ticks, so the handler runs while the click has not returned.
        Dim answer As New Timer With {.Interval = 300}
        AddHandler answer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    ' Any open form except the magnifier that holds an editable drop-down combo
                    ' box is taken to be the file dialog.
                    Dim nameBox = FindControls(dialog).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                    If dialog Is magnifier OrElse nameBox Is Nothing Then Continue For
                    ' Stopped first, so that a later tick cannot act on the same dialog again.
                    answer.Stop()
                    Dim buttonText = If(fileName Is Nothing, "Cancel", "Save")
                    If fileName IsNot Nothing Then nameBox.Text = fileName
                    FindControls(dialog).OfType(Of Button)().First(Function(b) b.Text.Contains(buttonText)).PerformClick()
                    Return
                Next
            End Sub
        answer.Start()
        magnifier.SaveAsToolStripMenuItem.PerformClick()
        ' Reached only after the dialog has closed and PerformClick has returned.
        answer.Dispose()
    End Sub

    Private Shared Function FindControls(parent As Control) As IEnumerable(Of Control)
        ' Flattens the control tree depth first, listing each parent before its children.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(FindControls(c)))
    End Function

    <Fact>
    Public Sub SaveAsPicksTheFormatFromTheTypedExtension()
        ShowColour(Color.Red, RedSpot)
        Dim magnifier = ShowMagnifier(RedSpot)
        ' A fresh random folder means that only this test's files are counted at the end.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)

        ' The upper-case JPG checks that the extension is matched without regard to case. The tif
        ' entry expects an unrecognised extension to be saved as PNG.
        For Each saved In {("view.JPG", Imaging.ImageFormat.Jpeg), ("view.bmp", Imaging.ImageFormat.Bmp), ("view.tif", Imaging.ImageFormat.Png)}
            Dim path = IO.Path.Combine(folder, saved.Item1)
            SaveThroughDialog(magnifier, path)
            ' The Using block releases the file lock. Formats are compared by Guid because
            ' ImageFormat objects for the same format may be different instances.
            Using image = Drawing.Image.FromFile(path)
                Assert.Equal(saved.Item2.Guid, image.RawFormat.Guid)
            End Using
        Next

        ' Cancelling must write nothing, which leaves exactly the three saved files.
        SaveThroughDialog(magnifier, Nothing)
        Assert.Equal(3, IO.Directory.GetFiles(folder).Length)
    End Sub
End Class
