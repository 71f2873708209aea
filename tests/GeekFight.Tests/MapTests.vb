''' <summary>
''' Tests that random maps are built as asked and that a saved map file loads back unchanged. The
''' first test fixes the shared random generator, builds a map, then scans every cell to count rock
''' and trees and to check what lies under grass and each tree. The second test fills the shared
''' Map.GameMap with blocks, creatures and boxes and saves it. It then replaces the grid with a tiny
''' one, loads the file into fresh lists and compares each field. Last, it checks that a save to a
''' path that can't be written shows a dialog.
''' </summary>
Public Class MapTests
    ''' <summary>
    ''' Job 14, the editor's key J: rock hills along the bottom, grass on their tops and the trees
    ''' asked for, each on rock at the offset its image needs.
    ''' </summary>
    <Fact>
    Public Sub RandomMapLaysRockHillsGrassAndTrees()
        ' Seed 7 makes the generated map the same on every run, so the counts below hold.
        GeneralOperations.RandomNumberGenerator = New Random(7)
        Map.CreateRandomMap(100, 60, 3, 3, 3)

        Dim Rock As Integer = 0, Raised As Integer = 0, Trees As Integer = 0
        For X = 0 To 99
            For Y = 1 To 59
                Dim Block As Map.MapBlockType = Map.GameMap(X, Y)
                If Block = Map.MapBlockType.RocksBlock Then
                    Rock += 1
                    ' Rock above the bottom row, Y 59, is part of a hill and not the base.
                    If Y < 59 Then Raised += 1
                End If
                If Block = Map.MapBlockType.Grass Then Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X, Y + 1))
                If Block = Map.MapBlockType.FullTree Then
                    Trees += 1
                    ' The tree's image reaches 10 rows down, so the rock it stands on must be 3
                    ' and 4 columns right of its top-left block.
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 3, Y + 10))
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 4, Y + 10))
                End If
                If Block = Map.MapBlockType.FullTree2 Then
                    Trees += 1
                    ' The second tree image is larger: its footing is 16 and 17 columns right and
                    ' 19 rows down.
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 16, Y + 19))
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 17, Y + 19))
                End If
            Next
        Next
        Assert.True(Rock > 80)
        Assert.True(Raised > 0)
        Assert.Equal(3, Trees)
    End Sub

    ''' <summary>
    ''' Job 15, with the sprites of the shipped images: every creature kind, with its text (code
    ''' page 1256), and every box kind come back from the file where they were saved.
    ''' </summary>
    <Fact>
    Public Sub SavedMapLoadsBackWithEveryCreatureAndBox()
        Assert.True(LoadAllSprites())
        Map.CreateEmptyMap(30, 20)
        Map.GameMap(5, 6) = Map.MapBlockType.WaterBlock
        ' 300 \ 16 = 18 is the column of pixel X 300, where the saved hero stands.
        Map.GameMap(300 \ 16, 7) = Map.MapBlockType.TreeBranches
        ' Keeps the grid as saved, to compare with the one the load builds.
        Dim Blocks(,) As Map.MapBlockType = Map.GameMap
        Dim Saved As New Hero With {.MapX = 88, .MapY = 300}
        Dim Enemies As New List(Of BaseCreature) From {New StupidEnemy, New PresistantEnemy, New MonkeyEnemy, New Smoke,
            New Info With {.Message = "Jump!" & vbLf & "اقفز"}, New SpiderEnemy, New OnOffButton With {.ObjectToAffact = "door"},
            New Gate With {.ObjectName = "door"}, New Action With {.ActionType = "next"}}
        For I = 0 To Enemies.Count - 1
            ' Each creature gets its own X (70, 100, 130 and so on) and Y (200 + I), so order and
            ' position can be checked by index.
            Enemies(I).MapX = 70 + I * 30
            Enemies(I).MapY = 200 + I
        Next
        Dim Boxes As New List(Of Box)
        For Each Kind As Box.BoxContent In [Enum].GetValues(GetType(Box.BoxContent))
            ' Each kind goes one block further right: kind 0 at 260, kind 1 at 276.
            Boxes.Add(New Box(Kind, 260 + Kind * 16, 256))
        Next
        Dim File As String = IO.Path.GetTempFileName()
        Map.SaveMap(File, Saved, Enemies, Boxes)

        ' Shrinking the map first makes the size check below prove the size came from the file.
        Map.CreateEmptyMap(4, 4)
        Dim Loaded As BaseCreature = New Hero
        Dim LoadedEnemies As List(Of BaseCreature) = Nothing
        Dim LoadedBoxes As List(Of Box) = Nothing
        Map.LoadMap(File, Loaded, LoadedEnemies, LoadedBoxes)

        Assert.Equal(Blocks.GetLength(0), Map.GameMap.GetLength(0))
        Assert.Equal(Blocks, Map.GameMap)
        Assert.Equal(88.0F, Loaded.MapX)
        Assert.Equal(300.0F, Loaded.MapY)
        Assert.Equal(Enemies.Count, LoadedEnemies.Count)
        For I = 0 To Enemies.Count - 1
            Assert.IsType(Enemies(I).GetType(), LoadedEnemies(I))
            Assert.Equal(Enemies(I).MapX, LoadedEnemies(I).MapX)
            Assert.Equal(Enemies(I).MapY, LoadedEnemies(I).MapY)
        Next
        ' Indices 4, 6, 7 and 8 follow the list built above.
        Assert.Equal("Jump!" & vbLf & "اقفز", CType(LoadedEnemies(4), Info).Message)
        Assert.Equal("door", CType(LoadedEnemies(6), OnOffButton).ObjectToAffact)
        Assert.Equal("door", CType(LoadedEnemies(7), Gate).ObjectName)
        Assert.Equal("next", CType(LoadedEnemies(8), Action).ActionType)
        Assert.Equal(Boxes.Count, LoadedBoxes.Count)
        For I = 0 To Boxes.Count - 1
            Assert.Equal(Boxes(I).ItemType, LoadedBoxes(I).ItemType)
            Assert.Equal(Boxes(I).MapX, LoadedBoxes(I).MapX)
            Assert.Equal(Boxes(I).MapY, LoadedBoxes(I).MapY)
        Next

        ' A map that can't be written is told in a message box, not taken for saved.
        Dim Told As Form = Nothing
        ' The dialog is caught from a callback 300 ms later and closed, so the save call can
        ' return.
        Game.After(300, Sub()
                            Told = Game.Dialog()
                            Told.Close()
                        End Sub)
        ' The folder File & ".missing" does not exist, so the write fails.
        Map.SaveMap(IO.Path.Combine(File & ".missing", "map.map"), Saved, Enemies, Boxes)
        Assert.NotNull(Told)
    End Sub
End Class
