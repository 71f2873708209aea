Imports AgateLib.InputLib
''' <summary>
''' The start window. Play shows the welcome screen and Map editor opens the editor on a new empty
''' map; either starts the game display first. The program ends when they return.
''' </summary>
Public Class MainForm
    ''' <summary>
    ''' Starts the game display the way GeneralOperations expects it. A failing step is told in a
    ''' message box and False is returned.
    ''' </summary>
    Public Function StartDisplay() As Boolean
        If Not Init2DDisplay() Then
            MsgBox("The display could not be set up.")
        ElseIf Not InitGameWindow(FullScreenCheckBox.Checked, MyDisplayWidth, MyDisplayHeight) Then
            MsgBox("The game window could not be opened.")
        ElseIf Not LoadAllSprites() Then
            MsgBox("The images could not be loaded.")
        ElseIf Not LoadAllSoundsToMemory() Then
            MsgBox("The sounds could not be loaded.")
        Else
            Try
                Map.CreateBrickShapes()
                Return True
            Catch ex As Exception
                MsgBox("The block images could not be loaded: " & ex.Message)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Plays every map of Folder in the order that the welcome screen lists them, each with a fresh
    ''' hero and lists. An Action's text goes on to the next map; "DEAD", "ESC" or a closed window
    ''' (Nothing) ends the adventure.
    ''' </summary>
    Public Sub PlayAdventure(ByVal Folder As String)
        For Each F In IO.Directory.GetFiles(Folder)
            If (F.EndsWith(".map") = False) Then Continue For
            UserCharacter = New Hero
            EnemyList = New List(Of BaseCreature)
            BoxList = New List(Of Box)
            Map.LoadMap(F, UserCharacter, EnemyList, BoxList)
            Dim Result As String = RenderingSub()
            If (Map.MapMusic Is Nothing = False AndAlso Map.MapMusic.Playing = True) Then Map.MapMusic.Stop()
            If (Result Is Nothing OrElse Result = "DEAD" OrElse Result = "ESC") Then Exit For
        Next
    End Sub

    Private Sub PlayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayButton.Click
        If Not StartDisplay() Then Return
        ' "1" starts an adventure. The welcome screen has shut the display down before returning
        ' it, and its key flag is cleared so that the next welcome screen does not read it again.
        Do While RenderWelcomeScreen() = "1"
            Keyboard.Keys(KeyCode.D1) = False
            If Not StartDisplay() Then Exit Do
            PlayAdventure(Application.StartupPath & "\maps")
        Loop
        Me.Close()
    End Sub

    ''' <summary>
    ''' The editor's Esc ends the program itself; it returns here only when its window was closed.
    ''' </summary>
    Private Sub EditorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditorButton.Click
        If Not StartDisplay() Then Return
        ' CInt throws on empty or non-numeric text, so a Cancel or a size that is not a number ends
        ' the program, as the editor's Esc does.
        Dim MapWidth As String = InputBox("Enter the map width in blocks", "Map width", 100)
        Dim MapHeight As String = InputBox("Enter the map height in blocks", "Map height", 50)
        If Not (IsNumeric(MapWidth) And IsNumeric(MapHeight)) Then
            Me.Close()
            Return
        End If
        Map.CreateEmptyMap(CInt(MapWidth), CInt(MapHeight))
        RenderingMapSub()
        Me.Close()
    End Sub
End Class
