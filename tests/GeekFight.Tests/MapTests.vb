Public Class MapTests
    ''' <summary>
    ''' Job 14, the editor's key J: rock hills along the bottom, grass on their tops and the trees
    ''' asked for, each on rock at the offset its image needs.
    ''' </summary>
    <Fact>
    Public Sub RandomMapLaysRockHillsGrassAndTrees()
        GeneralOperations.RandomNumberGenerator = New Random(7)
        Map.CreateRandomMap(100, 60, 3, 3, 3)

        Dim Rock As Integer = 0, Raised As Integer = 0, Trees As Integer = 0
        For X = 0 To 99
            For Y = 1 To 59
                Dim Block As Map.MapBlockType = Map.GameMap(X, Y)
                If Block = Map.MapBlockType.RocksBlock Then
                    Rock += 1
                    If Y < 59 Then Raised += 1
                End If
                If Block = Map.MapBlockType.Grass Then Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X, Y + 1))
                If Block = Map.MapBlockType.FullTree Then
                    Trees += 1
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 3, Y + 10))
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 4, Y + 10))
                End If
                If Block = Map.MapBlockType.FullTree2 Then
                    Trees += 1
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 16, Y + 19))
                    Assert.Equal(Map.MapBlockType.RocksBlock, Map.GameMap(X + 17, Y + 19))
                End If
            Next
        Next
        Assert.True(Rock > 80)
        Assert.True(Raised > 0)
        Assert.Equal(3, Trees)
    End Sub
End Class
