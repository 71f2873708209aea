' Stand-in for AgateLib (no package registry serves it), written from the calls that GeekFight
' makes: it sets nothing up and shows no setup dialog.
Public Class AgateSetup
    ''' <summary>
    ''' Always False: there is no setup dialog that a user could cancel.
    ''' </summary>
    Public ReadOnly WasCanceled As Boolean = False

    Public Sub InitializeAll()
    End Sub

    ''' <summary>
    ''' Shuts the display down: the game window closes.
    ''' </summary>
    Public Sub Dispose()
        DisplayLib.Display.CloseWindow()
    End Sub
End Class

Public NotInheritable Class Core
    ''' <summary>
    ''' Lets the game window's events in: key presses and releases, painting and closing.
    ''' </summary>
    Public Shared Sub KeepAlive()
        Windows.Forms.Application.DoEvents()
    End Sub
End Class
