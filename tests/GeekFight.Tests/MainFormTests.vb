Imports AgateLib.InputLib
''' <summary>
''' The jobs that MainForm starts: the display, the welcome screen, play, the adventure and the
''' editor.
''' </summary>
Public Class MainFormTests
    <Fact>
    Public Sub StartOpensTheGameWindowWithSpritesAndBlocks()
        Game.Start()
        Assert.False(GameWindow.IsClosed)
        Assert.Equal(18, SpriteList.Count)
        Assert.Equal(16, Map.BrickShapes.Count)
    End Sub

    ''' <summary>
    ''' Jobs 2 and 12: what MainForm acts on, with Nothing once the window is closed.
    ''' </summary>
    <Fact>
    Public Sub WelcomeScreenReturnsEndOnEscOneOnKeyOneAndNothingWhenClosed()
        Game.Start()
        Keyboard.Keys(KeyCode.Escape) = True
        Assert.Equal("End", RenderWelcomeScreen())
        Assert.True(GameWindow.IsClosed)

        Game.Start()
        Keyboard.Keys(KeyCode.D1) = True
        Assert.Equal("1", RenderWelcomeScreen())

        Game.Start()
        Game.After(300, AddressOf Game.CloseWindows)
        Assert.Null(RenderWelcomeScreen())
    End Sub

    ''' <summary>
    ''' With no maps to list, Enter and 2 choose nothing, and Esc still ends the welcome screen.
    ''' </summary>
    <Fact>
    Public Sub WelcomeScreenWithNoMapsPlaysNothing()
        Dim Folder As String = IO.Path.Combine(Application.StartupPath, "maps")
        IO.Directory.Move(Folder, Folder & ".away")
        Try
            IO.Directory.CreateDirectory(Folder)
            Game.Start()
            Keyboard.Keys(KeyCode.Enter) = True
            Keyboard.Keys(KeyCode.D2) = True
            Game.After(300, Sub() Keyboard.Keys(KeyCode.Escape) = True)
            Assert.Equal("End", RenderWelcomeScreen())
        Finally
            IO.Directory.Delete(Folder)
            IO.Directory.Move(Folder & ".away", Folder)
        End Try
    End Sub

    ''' <summary>
    ''' Jobs 3 and 10: the hero walks right into an Action, whose text ends play; the camera
    ''' follows him.
    ''' </summary>
    <Fact>
    Public Sub PlayReturnsTheTextOfTheActionTheHeroWalksInto()
        Game.Start()
        Game.NewMap(40, 6)
        Game.Add(New Action, 14).ActionType = "next map"
        Keyboard.Keys(KeyCode.Right) = True
        Assert.Equal("next map", RenderingSub())
        Assert.True(UserCharacter.MapX > 6 * 16 + 8 + 100)
        Assert.Equal(CInt(UserCharacter.MapX), EyeX)
    End Sub

    ''' <summary>
    ''' Four maps, told apart by their widths, in the order the adventure lists them: Actions on
    ''' the first, second and fourth, and on the third an enemy penned in with the hero.
    ''' </summary>
    <Fact>
    Public Sub AdventureGoesOnAfterAnActionAndStopsOnDead()
        Game.Start()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "adventure" & Environment.TickCount)
        IO.Directory.CreateDirectory(Folder)
        For Each Name In {"a.map", "b.map", "c.map", "d.map", "notes.txt"}
            IO.File.WriteAllText(IO.Path.Combine(Folder, Name), "")
        Next
        Dim Maps As New List(Of String)
        For Each F In IO.Directory.GetFiles(Folder)
            If F.EndsWith(".map") Then Maps.Add(F)
        Next
        For I = 0 To 3
            Game.NewMap(30 + I, 9)
            If I = 2 Then
                Game.Wall(7, 6)
                Game.Wall(11, 6)
                Game.Add(New PresistantEnemy, 9)
            Else
                Game.Add(New Action, 9).ActionType = "on"
            End If
            Map.SaveMap(Maps(I), UserCharacter, EnemyList, BoxList)
        Next

        Dim Form As New MainForm
        Form.PlayAdventure(Folder)
        Assert.Equal(32, Map.GameMap.GetLength(0))
        Assert.Equal(0, UserCharacter.CurrentHP)
    End Sub

    ''' <summary>
    ''' Job 13 with keys that open no dialog: 2 paints a brick at the cursor, then Right moves it
    ''' one block and R places a stupid enemy there; closing the window ends the editor.
    ''' </summary>
    <Fact>
    Public Sub EditorPaintsTheTileAndPlacesTheEnemyUntilItsWindowCloses()
        Game.Start()
        Map.CreateEmptyMap(40, 20)
        Keyboard.Keys(KeyCode.D2) = True
        Game.InTurn(Sub()
                        Keyboard.Keys(KeyCode.D2) = False
                        Keyboard.Keys(KeyCode.Right) = True
                        Keyboard.Keys(KeyCode.R) = True
                    End Sub,
                    AddressOf Game.CloseWindows)
        RenderingMapSub()
        Assert.Equal(Map.MapBlockType.BrickBlock, Map.GameMap(2, 2))
        Dim Enemy As BaseCreature = Assert.Single(EnemyList)
        Assert.IsType(Of StupidEnemy)(Enemy)
        Assert.Equal(56.0F, Enemy.MapX)
        Assert.Equal(48.0F, Enemy.MapY)
        Assert.False(UserCharacter.IsRendered)
    End Sub

    ''' <summary>
    ''' Job 13 with its dialogs: key 6 places a gate named as typed, J with its three questions
    ''' cancelled lays no random map, and the hero can be set on the bottom row.
    ''' </summary>
    <Fact>
    Public Sub EditorPlacesAGateSkipsACancelledRandomMapAndSetsTheHeroOnTheBottomRow()
        Game.Start()
        Map.CreateEmptyMap(40, 20)
        Dim Blocks(,) As Map.MapBlockType = CType(Map.GameMap.Clone(), Map.MapBlockType(,))
        Keyboard.Keys(KeyCode.D6) = True
        Game.InTurn(Sub()
                        Dim Name As TextReadWindow = Game.Dialog()
                        Name.Controls("TextBox1").Text = "door"
                        CType(Name.Controls("Button1"), Button).PerformClick()
                    End Sub,
                    Sub() Keyboard.Keys(KeyCode.J) = True,
                    Sub() Game.Dialog().Close(),
                    Sub() Game.Dialog().Close(),
                    Sub() Game.Dialog().Close(),
                    Sub()
                        Keyboard.Keys(KeyCode.LShift) = True
                        Keyboard.Keys(KeyCode.Down) = True
                    End Sub,
                    Sub()
                        Keyboard.Keys(KeyCode.LShift) = False
                        Keyboard.Keys(KeyCode.E) = True
                    End Sub,
                    AddressOf Game.CloseWindows)
        RenderingMapSub()
        Dim Door As Gate = Assert.IsType(Of Gate)(Assert.Single(EnemyList))
        Assert.Equal("door", Door.ObjectName)
        Assert.Equal(64.0F, Door.MapY)
        Assert.Equal(Blocks(20, 16), Map.GameMap(20, 16))
        Assert.Equal(Blocks(20, 10), Map.GameMap(20, 10))
        Assert.True(UserCharacter.IsRendered)
        Assert.Equal(19 * 16 + 32.0F, UserCharacter.MapY)
    End Sub

    ''' <summary>
    ''' Job 13's W: a map wider than the editor's first one loads, and with the cursor moved to its
    ''' right end the view reaches that end.
    ''' </summary>
    <Fact>
    Public Sub EditorLoadsAWiderMapAndItsViewReachesTheRightEnd()
        Game.Start()
        Game.NewMap(60, 5)
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "wide" & Environment.TickCount & ".map")
        Map.SaveMap(FileName, UserCharacter, EnemyList, BoxList)
        Map.CreateEmptyMap(40, 20)
        Keyboard.Keys(KeyCode.W) = True
        Game.InTurn(Sub()
                        Dim Open As Form = Game.Dialog()
                        For Each C As Control In Open.Controls
                            If TypeOf C Is ComboBox AndAlso CType(C, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then C.Text = FileName
                        Next
                        Open.AcceptButton.PerformClick()
                    End Sub,
                    Sub()
                        Keyboard.Keys(KeyCode.LShift) = True
                        Keyboard.Keys(KeyCode.Right) = True
                    End Sub,
                    AddressOf Game.CloseWindows)
        RenderingMapSub()
        Assert.Equal(60, Map.GameMap.GetLength(0))
        Assert.Equal(60 * 16, Map.ViewX2)
    End Sub
End Class
