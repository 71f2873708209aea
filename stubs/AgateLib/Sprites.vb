' Stand-in for AgateLib's sprites (no package registry serves AgateLib), written from the calls
' that GeekFight makes.
Namespace Sprites
    ''' <summary>
    ''' Frames of Width x Height cut from one image, left to right and then row by row.
    ''' </summary>
    Public Class Sprite
        Private ReadOnly Image As Drawing.Bitmap
        Private ReadOnly Width As Integer
        Private ReadOnly Height As Integer
        Public CurrentFrameIndex As Integer
        Public Alpha As Double = 1
        ''' <summary>
        ''' In radians, about the frame's centre.
        ''' </summary>
        Public RotationAngle As Double

        Public Sub New(ByVal FileName As String, ByVal Width As Integer, ByVal Height As Integer)
            Image = DisplayLib.Display.LoadImage(FileName)
            Me.Width = Width
            Me.Height = Height
        End Sub

        Public Sub Draw(ByVal X As Single, ByVal Y As Single)
            Dim Columns As Integer = Math.Max(1, Image.Width \ Width)
            Dim Source As New Drawing.Rectangle((CurrentFrameIndex Mod Columns) * Width, (CurrentFrameIndex \ Columns) * Height, Width, Height)
            DisplayLib.Display.DrawImage(Image, Source, X, Y, Width, Height, Alpha, RotationAngle)
        End Sub
    End Class
End Namespace
