' Stand-in for AgateLib's sound (no package registry serves AgateLib), written from the calls that
' GeekFight makes. There is no sound device: a buffer checks that its file is there and keeps
' what the game reads back.
Namespace AudioLib
    Public Class SoundBuffer
        Public Volume As Double = 1
        Private Playing As Boolean

        Public Sub New(ByVal FileName As String)
            If Not IO.File.Exists(DisplayLib.Display.LocalPath(FileName)) Then
                Throw New IO.FileNotFoundException("No such sound file", FileName)
            End If
        End Sub

        Public Sub Play()
            Playing = True
        End Sub

        Public Sub [Stop]()
            Playing = False
        End Sub

        ''' <summary>
        ''' True from Play until Stop.
        ''' </summary>
        Public ReadOnly Property IsPlaying() As Boolean
            Get
                Return Playing
            End Get
        End Property
    End Class
End Namespace
