' Stand-in for AgateLib's geometry types (no package registry serves AgateLib), written from the
' calls that GeekFight makes.
Namespace Geometry
    Public Structure Color
        Public A, R, G, B As Integer

        Public Shared Function FromArgb(ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Color
            Return New Color With {.A = A, .R = R, .G = G, .B = B}
        End Function

        Public Shared Function FromArgb(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Color
            Return FromArgb(255, R, G, B)
        End Function

        Public Shared ReadOnly White As Color = FromArgb(255, 255, 255)
        Public Shared ReadOnly Black As Color = FromArgb(0, 0, 0)
        Public Shared ReadOnly Red As Color = FromArgb(255, 0, 0)

        ''' <summary>
        ''' Channels outside 0 to 255 are drawn at the nearest end of that range.
        ''' </summary>
        Friend Function ToDrawing() As Drawing.Color
            Return Drawing.Color.FromArgb(Channel(A), Channel(R), Channel(G), Channel(B))
        End Function

        Private Shared Function Channel(ByVal Value As Integer) As Integer
            Return Math.Max(0, Math.Min(255, Value))
        End Function
    End Structure

    Public Structure Point
        Public X, Y As Integer

        Public Sub New(ByVal X As Integer, ByVal Y As Integer)
            Me.X = X
            Me.Y = Y
        End Sub
    End Structure

    Public Structure Size
        Public Width, Height As Integer

        Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
            Me.Width = Width
            Me.Height = Height
        End Sub
    End Structure

    Public Structure Rectangle
        Public X, Y, Width, Height As Integer

        Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
            Me.X = X
            Me.Y = Y
            Me.Width = Width
            Me.Height = Height
        End Sub
    End Structure
End Namespace
