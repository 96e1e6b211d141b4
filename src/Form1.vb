''' <summary>
''' A timer repeatedly copies a screen region centred on the cursor, sized to the form divided by
''' the magnification factor, and stretches it with bicubic interpolation to fill the form's
''' background. Alt+X toggles a frozen state in which the timer stops recapturing and a single
''' capture stays on screen. Freezing is refused while the cursor is over the form's client area.
''' The factor is shared state set from the combo box or the context menu and read by both capture
''' paths. The background image can be copied to the clipboard or saved in a format chosen by the
''' file extension.
''' </summary>
Public Class Form1
    Private isFrozen As Boolean = False
    Private frozenImage As Bitmap = Nothing

    Private magnificationFactor As Integer = 2

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form's KeyDown handler see Alt+X even when a child control, such as
        ' the combo box, has focus.
        Me.KeyPreview = True
        cmbo1.Text = magnificationFactor
        ' Starting the timer begins live magnification, because each tick updates the title and
        ' recaptures unless frozen.
        Timer1.Start()
    End Sub

    Private Sub Form1_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = MouseButtons.Right Then
            Me.Menu1.Show(Me, e.Location)
        End If
    End Sub

    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.Alt AndAlso e.KeyCode = Keys.X Then
            ToggleFreeze()
        End If
    End Sub

    Private Sub CaptureScreenForFreeze(cursorPos As Point)

        ' The source region is the form size divided by the factor, so stretching it back to form
        ' size enlarges it by that factor; an 800x600 form at factor 4 captures 200x150 pixels,
        ' and a cursor at (1000,500) gives a capture origin of (900,425).
        Dim newWidth As Integer = CInt(Me.Width / magnificationFactor)
        Dim newHeight As Integer = CInt(Me.Height / magnificationFactor)

        ' Create a new bitmap for the desktop capture
        Dim desktopBmp As New Bitmap(newWidth, newHeight, Imaging.PixelFormat.Format32bppArgb)

        ' Use graphics from the new bitmap
        Using g As Graphics = Graphics.FromImage(desktopBmp)

            ' Get screen copy
            g.CopyFromScreen(CInt(cursorPos.X - newWidth / 2), CInt(cursorPos.Y - newHeight / 2), 0, 0, New Size(newWidth, newHeight), CopyPixelOperation.SourceCopy)

        End Using

        ' create a larger bitmap
        Me.frozenImage = New Bitmap(Me.Width, Me.Height, Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(Me.frozenImage)

            ' Bicubic interpolation smooths the enlarged pixels instead of showing blocky
            ' nearest-neighbour squares.
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            ' draw captured image on larger bitmap
            g.DrawImage(desktopBmp,
                            New Rectangle(0, 0, Me.Width, Me.Height),
                            New Rectangle(0, 0, desktopBmp.Width, desktopBmp.Height),
                                        GraphicsUnit.Pixel)

        End Using

        ' Only the enlarged frozenImage outlives this method; the small capture is released once
        ' drawn.
        desktopBmp.Dispose()
    End Sub

    Private Sub ToggleFreeze()
        ' The flag is flipped first and reverted below if the freeze is refused.
        isFrozen = Not isFrozen

        If isFrozen Then
            Dim cursorPos As Point = Cursor.Position
            ' does cursor rectangle contain cursor location
            If Not Me.RectangleToScreen(Me.ClientRectangle).Contains(cursorPos) Then
                CaptureScreenForFreeze(cursorPos)
            Else
                ' cursor in form - do not freeze
                isFrozen = False
            End If
        Else
            ' The frozen bitmap is released when unfreezing; a copy of it stays shown until live
            ' capture replaces it on the next tick with the cursor outside the window.
            If Not Me.frozenImage Is Nothing Then
                ' A separate copy is needed because the frozen bitmap is disposed next, and
                ' CaptureAndMagnify later disposes whatever BackgroundImage holds.
                Me.BackgroundImage = New Bitmap(Me.frozenImage)
                Me.frozenImage.Dispose()
                Me.frozenImage = Nothing
            End If
        End If

        ' The frozen image is shown only when a capture actually happened, since a refused freeze
        ' has already reset isFrozen.
        If isFrozen AndAlso Not Me.frozenImage Is Nothing Then
            Me.BackgroundImage = Me.frozenImage
        End If
    End Sub

    Private Sub CaptureAndMagnify()
        Dim cursorPos As Point = Cursor.Position

        ' Calculate the magnified image size
        Dim newWidth As Integer = CInt(Me.Width / magnificationFactor)
        Dim newHeight As Integer = CInt(Me.Height / magnificationFactor)

        ' Create a new bitmap and a graphics object from it
        Dim tempImage As New Bitmap(newWidth, newHeight, Imaging.PixelFormat.Format32bppArgb)
        ' No Using block covers g or tempImage, so every exit path below disposes them explicitly.
        Dim g As Graphics = Graphics.FromImage(tempImage)

        ' Copy the screen area to the graphics object
        Dim captureX As Integer = CInt(cursorPos.X - newWidth / 2)
        Dim captureY As Integer = CInt(cursorPos.Y - newHeight / 2)

        ' does cursor rectangle contain cursor location
        If Me.RectangleToScreen(Me.ClientRectangle).Contains(cursorPos) Then
            ' cursror in form, do not magnify
            g.Dispose()
            tempImage.Dispose()
            ' The previous frame stays on screen while the cursor is over the form.
            Return
        End If

        Try
            g.CopyFromScreen(captureX, captureY, 0, 0, New Size(newWidth, newHeight), CopyPixelOperation.SourceCopy)

            ' Draw the newly magnified image onto a bitmap
            Dim magnifiedImage As New Bitmap(Me.Width, Me.Height)
            Dim m As Graphics = Graphics.FromImage(magnifiedImage)
            m.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

            m.DrawImage(tempImage, New Rectangle(0, 0, Me.Width, Me.Height), New Rectangle(0, 0, newWidth, newHeight), GraphicsUnit.Pixel)
            ' The frame it replaces is released.
            Dim previousImage As Image = Me.BackgroundImage
            Me.BackgroundImage = magnifiedImage
            ' The old frame is disposed only after the new one is assigned, so the form never
            ' paints a disposed image.
            If previousImage IsNot Nothing Then previousImage.Dispose()
            m.Dispose()

        Catch ex As Exception

        Finally
            ' The Finally block releases the small capture and its Graphics whether or not copying
            ' and drawing succeeded.
            g.Dispose()
            tempImage.Dispose()
        End Try

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If isFrozen Then
            ' Str puts a leading space before a positive number, so the title reads "x 2" rather
            ' than "x2".
            Me.Text = "DALREVO Magnifier x" & Str(magnificationFactor) & " Frozen (ALT-X)"
        Else
            Me.Text = "DALREVO Magnifier x" & Str(magnificationFactor) & " Free (ALT-X)"
        End If

        If Not isFrozen Then
            CaptureAndMagnify()
        End If
    End Sub

    Private Sub Form1_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        ' Clicking the form reveals the combo box, and choosing an entry hides it again.
        cmbo1.Visible = True
    End Sub

    Private Sub cmbo1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbo1.SelectedIndexChanged
        ' Val reads the leading numeric part of the text, so "3" gives 3, and the resulting Double
        ' is converted to Integer on assignment.
        magnificationFactor = Val(Me.cmbo1.Text)
        cmbo1.Visible = False
    End Sub

    Private Sub X2ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X2ToolStripMenuItem.Click
        ' The menu items change the factor without updating the combo box text; the new factor
        ' applies from the next capture.
        magnificationFactor = 2
    End Sub

    Private Sub X3ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X3ToolStripMenuItem.Click
        magnificationFactor = 3
    End Sub

    Private Sub X4ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X4ToolStripMenuItem.Click
        magnificationFactor = 4
    End Sub

    Private Sub X5ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X5ToolStripMenuItem.Click
        magnificationFactor = 5
    End Sub

    Private Sub CopyToClipboadToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToClipboadToolStripMenuItem.Click
        If Me.BackgroundImage IsNot Nothing Then
            Clipboard.SetImage(Me.BackgroundImage)
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click

            Using saveDialog As New SaveFileDialog()
                saveDialog.Filter = "PNG Image|*.png|JPEG Image|*.jpg|Bitmap Image|*.bmp"
                saveDialog.Title = "Save the magnified image"
                If saveDialog.ShowDialog() = DialogResult.OK Then
                    Dim format As Imaging.ImageFormat = Imaging.ImageFormat.Png
                    ' ToLower lets ".JPG" match, and only .jpg and .bmp change the format, so any
                    ' other extension, or none, is saved as PNG.
                    Dim extension As String = System.IO.Path.GetExtension(saveDialog.FileName).ToLower()
                    Select Case extension
                        Case ".jpg"
                            format = Imaging.ImageFormat.Jpeg
                        Case ".bmp"
                            format = Imaging.ImageFormat.Bmp
                    End Select
                    ' Nothing is written if no frame has been captured yet.
                    If Me.BackgroundImage IsNot Nothing Then
                        Me.BackgroundImage.Save(saveDialog.FileName, format)
                    End If
                End If
            End Using

    End Sub
End Class
