' Stand-in for AgateLib's display (no package registry serves AgateLib), written from the calls
' that GeekFight makes: each call draws with System.Drawing into a back buffer, and a Windows
' Forms window shows that buffer at every EndFrame.
Namespace DisplayLib
    Public Enum FontStyle
        Bold = 1
    End Enum

    ''' <summary>
    ''' The game window. Closing it, or AgateSetup.Dispose, makes IsClosed True.
    ''' </summary>
    Public Class DisplayWindow
        Friend ReadOnly Window As New GameForm
        Friend ReadOnly Buffer As Drawing.Bitmap

        Private Sub New(ByVal Title As String, ByVal Width As Integer, ByVal Height As Integer, ByVal FullScreen As Boolean)
            Buffer = New Drawing.Bitmap(Width, Height)
            Window.Buffer = Buffer
            Window.Text = Title
            Window.ClientSize = New Drawing.Size(Width, Height)
            If FullScreen Then
                Window.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Window.StartPosition = Windows.Forms.FormStartPosition.Manual
                Window.Location = New Drawing.Point(0, 0)
                Window.TopMost = True
            End If
            Window.Show()
            Display.Current = Me
        End Sub

        Public Shared Function CreateWindowed(ByVal Title As String, ByVal Width As Integer, ByVal Height As Integer) As DisplayWindow
            Return New DisplayWindow(Title, Width, Height, False)
        End Function

        ''' <summary>
        ''' A borderless window of the size asked, at the top left of the screen.
        ''' </summary>
        Public Shared Function CreateFullScreen(ByVal Title As String, ByVal Width As Integer, ByVal Height As Integer) As DisplayWindow
            Return New DisplayWindow(Title, Width, Height, True)
        End Function

        Public ReadOnly Property IsClosed() As Boolean
            Get
                Return Window.IsDisposed
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shows the back buffer and turns key presses and releases into Keyboard.Keys.
    ''' </summary>
    Friend Class GameForm
        Inherits Windows.Forms.Form
        Friend Buffer As Drawing.Bitmap

        Protected Overrides Sub OnPaintBackground(ByVal e As Windows.Forms.PaintEventArgs)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As Windows.Forms.PaintEventArgs)
            e.Graphics.DrawImageUnscaled(Buffer, 0, 0)
        End Sub

        ''' <summary>
        ''' Arrow keys reach OnKeyDown instead of moving the focus.
        ''' </summary>
        Protected Overrides Function IsInputKey(ByVal KeyData As Windows.Forms.Keys) As Boolean
            Return True
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As Windows.Forms.KeyEventArgs)
            InputLib.Keyboard.Keys(e.KeyCode) = True
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As Windows.Forms.KeyEventArgs)
            InputLib.Keyboard.Keys(e.KeyCode) = False
        End Sub
    End Class

    Public NotInheritable Class Display
        ''' <summary>
        ''' The window drawn into: the one opened last.
        ''' </summary>
        Friend Shared Current As DisplayWindow
        Friend Shared Canvas As Drawing.Graphics
        Private Shared AskedForKeyboard As Boolean
        Private Shared ReadOnly FrameClock As Stopwatch = Stopwatch.StartNew()

        Public Shared Sub BeginFrame()
            Canvas = Drawing.Graphics.FromImage(Current.Buffer)
        End Sub

        ''' <summary>
        ''' Shows the frame, at most 60 frames a second as a display's refresh paces them. A window
        ''' that has lost the keyboard while it or no form is active, as Mono leaves it when a dialog
        ''' closes, asks for it back once.
        ''' </summary>
        Public Shared Sub EndFrame()
            Canvas.Dispose()
            If Not Current.IsClosed Then Current.Window.Refresh()
            Dim Wait As Long = 16 - FrameClock.ElapsedMilliseconds
            If Wait > 0 Then Threading.Thread.Sleep(CInt(Wait))
            FrameClock.Restart()
            Dim Lost As Boolean = (Windows.Forms.Form.ActiveForm Is Current.Window OrElse Windows.Forms.Form.ActiveForm Is Nothing) AndAlso Not Current.Window.Focused
            If Lost AndAlso Not AskedForKeyboard Then Current.Window.Focus()
            AskedForKeyboard = Lost
        End Sub

        Public Shared Sub Clear(ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer)
            Canvas.Clear(Geometry.Color.FromArgb(A, R, G, B).ToDrawing())
        End Sub

        Public Shared Sub FillRect(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Color As Geometry.Color)
            Using Brush As New Drawing.SolidBrush(Color.ToDrawing())
                Canvas.FillRectangle(Brush, X, Y, Width, Height)
            End Using
        End Sub

        Public Shared Sub DrawRect(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Color As Geometry.Color)
            Using Pen As New Drawing.Pen(Color.ToDrawing())
                Canvas.DrawRectangle(Pen, X, Y, Width, Height)
            End Using
        End Sub

        Public Shared Sub DrawLine(ByVal A As Geometry.Point, ByVal B As Geometry.Point, ByVal Color As Geometry.Color)
            Using Pen As New Drawing.Pen(Color.ToDrawing())
                Canvas.DrawLine(Pen, A.X, A.Y, B.X, B.Y)
            End Using
        End Sub

        Friend Shared Sub CloseWindow()
            If Current IsNot Nothing Then Current.Window.Close()
        End Sub

        ''' <summary>
        ''' The game names its files with backslashes; this names them where "/" separates folders.
        ''' </summary>
        Friend Shared Function LocalPath(ByVal FileName As String) As String
            Return FileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Friend Shared Function LoadImage(ByVal FileName As String) As Drawing.Bitmap
            Return New Drawing.Bitmap(LocalPath(FileName))
        End Function

        ''' <summary>
        ''' Draws the Source part of Image into the Width x Height box at X, Y, with Alpha from 0
        ''' (clear) to 1 (opaque), turned by Angle radians about the box's centre.
        ''' </summary>
        Friend Shared Sub DrawImage(ByVal Image As Drawing.Image, ByVal Source As Drawing.Rectangle, ByVal X As Single, ByVal Y As Single, ByVal Width As Integer, ByVal Height As Integer, ByVal Alpha As Double, ByVal Angle As Double)
            If Alpha >= 1 AndAlso Angle = 0 Then
                Canvas.DrawImage(Image, New Drawing.Rectangle(CInt(X), CInt(Y), Width, Height), Source, Drawing.GraphicsUnit.Pixel)
                Return
            End If
            Dim Attributes As New Drawing.Imaging.ImageAttributes
            Attributes.SetColorMatrix(New Drawing.Imaging.ColorMatrix With {.Matrix33 = CSng(Alpha)})
            Canvas.TranslateTransform(X + Width / 2.0F, Y + Height / 2.0F)
            Canvas.RotateTransform(CSng(Angle * 180 / Math.PI))
            Canvas.DrawImage(Image, New Drawing.Rectangle(-Width \ 2, -Height \ 2, Width, Height), Source.X, Source.Y, Source.Width, Source.Height, Drawing.GraphicsUnit.Pixel, Attributes)
            Canvas.ResetTransform()
        End Sub
    End Class

    ''' <summary>
    ''' An image read from a file, drawn whole or in part.
    ''' </summary>
    Public Class Surface
        Private ReadOnly Original As Drawing.Bitmap
        Private Image As Drawing.Bitmap
        Public Alpha As Double = 1

        Public Sub New(ByVal FileName As String)
            Original = Display.LoadImage(FileName)
            Image = Original
        End Sub

        Public ReadOnly Property SurfaceWidth() As Integer
            Get
                Return Original.Width
            End Get
        End Property

        Public ReadOnly Property SurfaceHeight() As Integer
            Get
                Return Original.Height
            End Get
        End Property

        Public ReadOnly Property DisplayWidth() As Integer
            Get
                Return Image.Width
            End Get
        End Property

        Public ReadOnly Property DisplayHeight() As Integer
            Get
                Return Image.Height
            End Get
        End Property

        ''' <summary>
        ''' Stretches the image to this size for every later draw.
        ''' </summary>
        Public WriteOnly Property DisplaySize() As Geometry.Size
            Set(ByVal Value As Geometry.Size)
                Image = New Drawing.Bitmap(Original, Value.Width, Value.Height)
            End Set
        End Property

        Public Sub Draw(ByVal X As Single, ByVal Y As Single)
            Display.DrawImage(Image, New Drawing.Rectangle(0, 0, Image.Width, Image.Height), X, Y, Image.Width, Image.Height, Alpha, 0)
        End Sub

        ''' <summary>
        ''' Draws the Source part of the (stretched) image with its OriginX, OriginY point at X, Y.
        ''' </summary>
        Public Sub Draw(ByVal X As Single, ByVal Y As Single, ByVal Source As Geometry.Rectangle, ByVal OriginX As Single, ByVal OriginY As Single)
            Display.DrawImage(Image, New Drawing.Rectangle(Source.X, Source.Y, Source.Width, Source.Height), X - OriginX, Y - OriginY, Source.Width, Source.Height, Alpha, 0)
        End Sub
    End Class

    Public Class FontSurface
        Private Shared ReadOnly Measure As Drawing.Graphics = Drawing.Graphics.FromImage(New Drawing.Bitmap(1, 1))
        Private ReadOnly Font As Drawing.Font
        Public Color As Geometry.Color = Geometry.Color.White

        Public Sub New(ByVal Family As String, ByVal Size As Single, ByVal Style As FontStyle)
            Font = New Drawing.Font(Family, Size, CType(Style, Drawing.FontStyle))
        End Sub

        Public Sub DrawText(ByVal X As Single, ByVal Y As Single, ByVal Text As String)
            Using Brush As New Drawing.SolidBrush(Color.ToDrawing())
                Display.Canvas.DrawString(Text, Font, Brush, X, Y)
            End Using
        End Sub

        Public Function StringDisplayWidth(ByVal Text As String) As Integer
            Return CInt(Math.Ceiling(Measure.MeasureString(Text, Font).Width))
        End Function

        Public Function StringDisplayHeight(ByVal Text As String) As Integer
            Return CInt(Math.Ceiling(Measure.MeasureString(Text, Font).Height))
        End Function
    End Class
End Namespace
