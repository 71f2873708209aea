' Stand-in for Managed DirectX's Microsoft.DirectX.AudioVideoPlayback (no package registry serves
' it), written from the calls that GeekFight makes. There is no sound device: it checks that the
' file is there and keeps what the game reads back, CurrentPosition running with the clock while
' it plays.
Public Enum SeekPositionFlags
    AbsolutePositioning
End Enum

Public Class Audio
    Private ReadOnly Clock As New Stopwatch
    Private StartPosition As Double
    ''' <summary>
    ''' Attenuation in hundredths of a decibel; 0 is full volume.
    ''' </summary>
    Public Volume As Integer

    Public Sub New(ByVal FileName As String)
        If Not IO.File.Exists(FileName.Replace("\"c, IO.Path.DirectorySeparatorChar)) Then
            Throw New IO.FileNotFoundException("No such audio file", FileName)
        End If
    End Sub

    Public Sub Play()
        Clock.Start()
    End Sub

    Public Sub [Stop]()
        Clock.Stop()
    End Sub

    Public ReadOnly Property Playing() As Boolean
        Get
            Return Clock.IsRunning
        End Get
    End Property

    ''' <summary>
    ''' Seconds from the start of the track.
    ''' </summary>
    Public ReadOnly Property CurrentPosition() As Double
        Get
            Return StartPosition + Clock.Elapsed.TotalSeconds
        End Get
    End Property

    Public Sub SeekCurrentPosition(ByVal Position As Double, ByVal Flags As SeekPositionFlags)
        StartPosition = Position
        If Clock.IsRunning Then Clock.Restart() Else Clock.Reset()
    End Sub
End Class
