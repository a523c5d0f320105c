Imports System.Drawing.Drawing2D

Namespace Controls

    ''' <summary>
    ''' Panel that paints a hue and brightness field and raises ColorSelected with the pixel under
    ''' the pointer. The pixel is read from three bitmaps of the same size, so one coordinate
    ''' indexes all of them.
    ''' </summary>
    Public Class NewColorBar
        Inherits Panel

        'call our events
        Public Event ColorSelected(ByVal ActualColor As Color, ByVal BaseColor As Color, ByVal BrightColor As Color)

        'declare our pens for the border
        Private _BorderPen As Pen

        'init our stuff
        Public Sub New()
            ' UserPaint with AllPaintingInWmPaint keeps all drawing in OnPaint, and ResizeRedraw
            ' repaints the whole area after a size change.
            SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)

            _BorderPen = New Pen(Color.Black)
            ' The bitmaps are built from the current size here and rebuilt on every Resize, so
            ' they keep matching Width and Height.
            InitImages()
        End Sub

        ''' <summary>
        ''' Rebuilds _Base (hue bands), _BarImage (_Base under a brightness overlay) and _Alpha (the
        ''' same overlay over plain white). Old bitmaps are disposed first so repeated resizes do
        ''' not pile up images.
        ''' </summary>
        Private Sub InitImages()
            If _Base IsNot Nothing Then : _Base.Dispose() : End If
            If _BarImage IsNot Nothing Then : _BarImage.Dispose() : End If
            If _Alpha IsNot Nothing Then : _Alpha.Dispose() : End If

            'redraw our colorbar
            _Base = DrawMultiGradientBitmap()

            'draw the colorbar
            Dim bmp As Bitmap
            Dim g As Graphics
            ' At 90 degrees the blend runs top to bottom: white at the top, clear at the middle,
            ' and black at alpha 200 at the bottom. Positions must start at 0, end at 1 and match
            ' the colors in count.
            Dim colors() As Color = New Color() {Color.White, Color.Transparent, Color.FromArgb(200, 0, 0, 0)}
            Dim pos() As Single = New Single() {0, 0.502F, 1.0F}
            Dim rect As Rectangle = New Rectangle(0, 0, _Base.Width, _Base.Height)
            Dim colorblend As ColorBlend = New ColorBlend
            Dim lgb As LinearGradientBrush = New LinearGradientBrush(rect, Color.White, Color.Black, 90, False)
            colorblend.Colors = colors
            colorblend.Positions = pos
            lgb.InterpolationColors = colorblend

            'create bitmap and perform linear gradient
            bmp = New Bitmap(_Base.Width, _Base.Height, Imaging.PixelFormat.Format32bppArgb)
            g = Graphics.FromImage(bmp)
            ' The base is drawn before the overlay; reversing the order would hide the hues.
            g.DrawImage(_Base, 0, 0, _Base.Width, _Base.Height)
            rect = New Rectangle(0, 0, _Base.Width, _Base.Height)
            g.FillRectangle(lgb, rect)

            'dispose of our graphics
            g.Dispose()
            g = Nothing
            _BarImage = bmp

            'begin drawing the alpha box
            rect = New Rectangle(0, 0, _Base.Width, _Base.Height)
            Dim sb As SolidBrush = New SolidBrush(Color.White)
            ' With white underneath, _Alpha keeps only the brightness part of a pick. At the
            ' bottom edge, black at alpha 200 over white gives about 255 - 200 = 55 per channel, a
            ' dark gray.
            _Alpha = New Bitmap(_Base.Width, _Base.Height, Imaging.PixelFormat.Format32bppArgb)
            g = Graphics.FromImage(_Alpha)
            g.FillRectangle(sb, rect)
            g.FillRectangle(lgb, rect)

            'dispose of our stuff
            sb.Dispose()
            sb = Nothing
            lgb.Dispose()
            lgb = Nothing
            g.Dispose()
            g = Nothing
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                _BorderPen.Dispose()
                _BorderPen = Nothing

                _Base.Dispose()
                _Base = Nothing

                _BarImage.Dispose()
                _BarImage = Nothing

                _Alpha.Dispose()
                _Alpha = Nothing

            End If
            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            'declare our stuff
            Dim g As Graphics = e.Graphics
            Dim rect As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
            ControlPaint.DrawBorder3D(g, rect)
            ' Inset by 2 pixels so the 3D border stays visible.
            e.Graphics.DrawImage(_BarImage, 2, 2, Me.Width - 4, Me.Height - 4)
        End Sub

        'our main images
        Private _Base As Bitmap
        Private _Alpha As Bitmap
        Private _BarImage As Bitmap

        ''' <summary>
        ''' Paints one 1-pixel row per step down the Height, and row y uses y for the weaker
        ''' channels. Row 0 holds pure hues, and row 100 starts at (255, 100, 100). The row index
        ''' becomes a color channel, so rows past 255 use 255, the most Color.FromArgb takes. A zero
        ''' Width or Height makes the Bitmap constructor fail.
        ''' </summary>
        Private Function DrawMultiGradientBitmap() As Bitmap

            'setup the rest of our variables
            Dim brightness As Integer = 255
            Dim bmp As Bitmap = New Bitmap(Me.Width, Me.Height)
            Using g As Graphics = Graphics.FromImage(bmp)

                'setup the rest of our variables
                Dim rect As Rectangle
                Dim y As Integer

                While y < Me.Height
                    rect = New Rectangle(0, y, Me.Width, 1)
                    Dim channel As Integer = Math.Min(y, 255)
                    Using lgb As LinearGradientBrush = New LinearGradientBrush(rect, Color.Blue, Color.Red, 0.0F, False)
                        Dim Colors() As Color = New Color() {Color.FromArgb(brightness, channel, channel), Color.FromArgb(brightness, brightness, channel), Color.FromArgb(channel, brightness, channel), Color.FromArgb(channel, brightness, brightness), Color.FromArgb(channel, channel, brightness), Color.FromArgb(brightness, channel, brightness), Color.FromArgb(brightness, channel, channel)}
                        ' Same stops as ColorTrackBar, so the hues line up with that strip.
                        Dim Positions() As Single = New Single() {0.0F, 0.1667F, 0.3372F, 0.502F, 0.6686F, 0.8313F, 1.0F}
                        Dim cBlend As ColorBlend = New ColorBlend
                        cBlend.Colors = Colors
                        cBlend.Positions = Positions
                        lgb.InterpolationColors = cBlend
                        g.FillRectangle(lgb, rect)
                    End Using
                    y += 1
                End While

            End Using

            'return out done bitmap
            Return bmp
        End Function

#Region "Methods - Mouse Events"

        ''' <summary>
        ''' Inside the inner area this sets the dropper cursor. While the left button is held it
        ''' keeps raising ColorSelected, so dragging picks continuously.
        ''' </summary>
        Private Sub ColorBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
            'update our current mouse location
            Dim cMouseLoc As Point = New Point(e.X, e.Y)

            'make sure the mouse is within the bounds of the picturebox
            If e.X > 2 And e.X < Me.Width - 4 And e.Y > 2 And e.Y < Me.Height - 4 Then
                ' Shift down 2 for the border, then scale up as OnPaint scales the image down into
                ' the inner area, so the pixel read is the one drawn under the pointer.
                cMouseLoc = New Point((cMouseLoc.X - 2) * Me.Width \ (Me.Width - 4), (cMouseLoc.Y - 2) * Me.Height \ (Me.Height - 4))

                'set the dropper cursor
                SetDropperCursor()

                'make sure the left mouse button is down
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    'get the colors from the location the person has clicked 
                    Dim BarColor As Color = _BarImage.GetPixel(cMouseLoc.X, cMouseLoc.Y)
                    ' The bounds test plus the shift and scale keep coordinates inside the bitmaps:
                    ' with Width 200, e.X runs from 3 to 195 and the pixel from 1 to 196.
                    Dim BaseColor As Color = _Base.GetPixel(cMouseLoc.X, cMouseLoc.Y)
                    Dim BrightColor As Color = _Alpha.GetPixel(cMouseLoc.X, cMouseLoc.Y)

                    'make sure the colors chosen are not transparent
                    If BarColor.A <> Color.Transparent.A And BaseColor.A <> Color.Transparent.A Then
                        'call the selected color event
                        RaiseEvent ColorSelected(BarColor, BaseColor, BrightColor)
                    End If
                End If
            Else
                'set our varibles for the dropper
                _Dropper = False
                Cursor = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Click carries no coordinates, so the pointer position is read in screen coordinates and
        ''' converted to client coordinates.
        ''' </summary>
        Private Sub ColorBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

            'get our current mouse location
            Dim cMouseLoc As Point = Me.PointToClient(Control.MousePosition)

            'make sure the mouse is within the bounds of the picturebox
            If cMouseLoc.X > 2 And cMouseLoc.X < Me.Width - 4 And cMouseLoc.Y > 2 And cMouseLoc.Y < Me.Height - 4 Then
                ' Shift down 2 for the border, then scale up as OnPaint scales the image down into
                ' the inner area, so the pixel read is the one drawn under the pointer.
                cMouseLoc = New Point((cMouseLoc.X - 2) * Me.Width \ (Me.Width - 4), (cMouseLoc.Y - 2) * Me.Height \ (Me.Height - 4))

                'set the dropper cursor
                SetDropperCursor()

                'get the colors from the location the person has clicked
                Dim BarColor As Color = _BarImage.GetPixel(cMouseLoc.X, cMouseLoc.Y)
                Dim BaseColor As Color = _Base.GetPixel(cMouseLoc.X, cMouseLoc.Y)
                Dim BrightColor As Color = _Alpha.GetPixel(cMouseLoc.X, cMouseLoc.Y)

                'make sure the colors chosen are not transparent
                If BarColor.A <> Color.Transparent.A And BaseColor.A <> Color.Transparent.A Then
                    'call the selected color event
                    RaiseEvent ColorSelected(BarColor, BaseColor, BrightColor)
                End If
            End If

        End Sub

        Private _Dropper As Boolean
        Private _DropperCursor As Cursor
        ''' <summary>
        ''' Loads the cursor resource once and caches it for later calls.
        ''' </summary>
        Private Sub SetDropperCursor()
            If _Dropper = False Then
                If _DropperCursor Is Nothing Then
                    'get the file
                    Dim cursor As IO.Stream = GetResource("dropper.cur")

                    'generate our strings to work with
                    _DropperCursor = New Cursor(cursor)

                    'dispose of our stuff
                    cursor.Close()
                    cursor = Nothing
                End If

                'set the cursor down here
                Me.Cursor = _DropperCursor
            End If
        End Sub

        ''' <summary>
        ''' GetCallingAssembly resolves to the caller's assembly, so from SetDropperCursor it reads
        ''' this assembly's resources, here "Selrino.Builder.dropper.cur". Returns Nothing when the
        ''' resource is absent or any exception occurs.
        ''' </summary>
        Public Function GetResource(ByVal FileName As String) As IO.Stream
            Try
                'get our assembly
                Dim MyAssembly As Reflection.Assembly = Reflection.Assembly.GetCallingAssembly()
                Dim o As IO.Stream

                'get out resources
                Dim sNamespace As String = "Selrino.Builder"
                sNamespace = sNamespace.Replace(" ", "_")
                o = MyAssembly.GetManifestResourceStream(sNamespace + "." + FileName)

                'return all done
                Return o
            Catch ex As Exception
                'histererically stupid move
            End Try
        End Function

        Private Sub ColorBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
            If e.X > 2 And e.X < Me.Width - 4 And e.Y > 2 And e.Y < Me.Height - 4 Then
                SetDropperCursor()
            End If
        End Sub

        Private Sub ColorBar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
            Me.Cursor = Cursors.Default
        End Sub

#End Region

        ''' <summary>
        ''' Scans _BarImage column by column and returns the _Alpha pixel at the first match, or
        ''' Color.Empty if none. Color.Equals also compares names, so only colors built from ARGB
        ''' values, such as those from ColorSelected, can match; a named color like Color.Red never
        ''' does. A 200 by 100 bar costs up to 20,000 GetPixel calls.
        ''' </summary>
        Public Function GetBrightColor(ByVal ActualColor As Color) As Color 'gets the brightcolor from passed actualcolor
            Dim bColor As Bitmap = _BarImage
            Dim returnColor As Color
            For i As Integer = 0 To bColor.Width - 1
                For ii As Integer = 0 To bColor.Height - 1
                    Dim cPoint As Point = New Point(i, ii)

                    'is the point same
                    If bColor.GetPixel(cPoint.X, cPoint.Y).Equals(ActualColor) = True Then
                        'start getting the colors
                        Return _Alpha.GetPixel(cPoint.X, cPoint.Y)
                    End If
                Next ii
            Next i
            Return returnColor
        End Function

        ''' <summary>
        ''' Rebuilds the bitmaps so they keep matching the control size.
        ''' </summary>
        Private Sub NewColorBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
            InitImages()
        End Sub
    End Class

End Namespace
