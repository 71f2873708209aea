Imports AgateLib.InputLib
''' <summary>
''' The movement and contact rules that every creature rests on, on a 30 x 20 empty map whose
''' bottom brick row (row 16) starts at y = 256.
''' </summary>
Public Class CreatureTests
    Private Function Creature(ByVal X As Single, ByVal Y As Single, ByVal AccX As Single, ByVal AccY As Single, ByVal CanBounce As Boolean) As BaseCreature
        Map.CreateEmptyMap(30, 20)
        GameTimeDiff = 1
        Return New BaseCreature With {.MapX = X, .MapY = Y, .AccX = AccX, .AccY = AccY, .CanBounce = CanBounce}
    End Function

    <Fact>
    Public Sub FallingCreatureSnapsOntoTheBlockOrBouncesOffIt()
        Dim Lander As BaseCreature = Creature(152, 250, 0, 10, False)
        Lander.UpdateLocation(Nothing)
        Assert.Equal(256.0F, Lander.MapY)
        Assert.True(Lander.IsStanding)
        Assert.Equal(0.0F, Lander.AccY)

        Dim Bouncer As BaseCreature = Creature(152, 250, 0, 9, True)
        Bouncer.UpdateLocation(Nothing)
        Assert.Equal(259.0F, Bouncer.MapY)
        Assert.Equal(-6.0F, Bouncer.AccY)
    End Sub

    <Fact>
    Public Sub WallStopsACreatureOnEitherSide()
        Dim Right As BaseCreature = Creature(183, 256, 2, 0, False)
        Map.GameMap(12, 15) = Map.MapBlockType.BrickBlock
        Right.UpdateLocation(Nothing)
        Assert.Equal(183.0F, Right.MapX)
        Assert.Equal(0.0F, Right.AccX)

        Dim Left As BaseCreature = Creature(136, 256, -3, 0, True)
        Map.GameMap(7, 15) = Map.MapBlockType.RocksBlock
        Left.UpdateLocation(Nothing)
        Assert.Equal(136.0F, Left.MapX)
        Assert.Equal(2.0F, Left.AccX)
    End Sub

    <Fact>
    Public Sub CreatureNearTheMapEdgeIsSwitchedOff()
        Dim Edge As BaseCreature = Creature(54, 256, -2, 0, False)
        Edge.UpdateLocation(Nothing)
        Assert.False(Edge.IsRendered)
        Edge.UpdateLocation(Nothing)
        Assert.Equal(54.0F, Edge.MapX)
    End Sub

    <Fact>
    Public Sub WaterSlowsTheStepAfterItIsFound()
        Dim Swimmer As BaseCreature = Creature(152, 256, 2.5F, 0, False)
        For X = 5 To 15
            Map.GameMap(X, 14) = Map.MapBlockType.WaterBlock
            Map.GameMap(X, 15) = Map.MapBlockType.WaterBlock
        Next
        Swimmer.UpdateLocation(Nothing)
        Assert.Equal(154.5F, Swimmer.MapX)
        Swimmer.UpdateLocation(Nothing)
        Assert.Equal(155.5F, Swimmer.MapX)
    End Sub

    <Fact>
    Public Sub ObjectsCollideWhenTheirEdgesTouch()
        Dim Body As BaseCreature = Creature(100, 100, 0, 0, False)
        Assert.True(Body.DoesObjectCollideWithCreature(116, 100, 16, 16))
        Assert.False(Body.DoesObjectCollideWithCreature(117, 100, 16, 16))
        Assert.True(Body.DoesObjectCollideWithCreature(100, 84, 16, 16))
        Assert.False(Body.DoesObjectCollideWithCreature(100, 83, 16, 16))
        Assert.True(Body.DoesObjectCollideWithCreature(100, 100, 64, 64))
        ' MapY is the feet, so the body spans 84 to 100: a flat object at its chest touches it,
        ' one just below its feet does not.
        Assert.True(Body.DoesObjectCollideWithCreature(100, 88, 16, 2))
        Assert.False(Body.DoesObjectCollideWithCreature(100, 106, 16, 2))
    End Sub

    ''' <summary>
    ''' The hero falls through tree branches to the floor, unless the glove he picks up where he
    ''' stands lets him stand on them.
    ''' </summary>
    <Fact>
    Public Sub GloveLetsTheHeroStandOnTreeBranches()
        For Each WithGlove In {False, True}
            Game.Start()
            Game.NewMap(30, 9)
            For X = 7 To 11
                Map.GameMap(X, 14) = Map.MapBlockType.TreeBranches
            Next
            UserCharacter.MapY = 14 * 16
            If WithGlove Then BoxList.Add(New Box(Box.BoxContent.Glove, 152, 14 * 16))
            Game.PlayFor(1500)
            Assert.Equal(If(WithGlove, 14 * 16, Game.FloorY), UserCharacter.MapY)
        Next
    End Sub
End Class
