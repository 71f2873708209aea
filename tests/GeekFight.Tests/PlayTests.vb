Imports AgateLib.InputLib
''' <summary>
''' Jobs 4 to 11: small maps played with RenderingSub, keys set as a player presses them.
''' </summary>
Public Class PlayTests
    ''' <summary>
    ''' Job 4: the persistent enemy walks up to the hero penned in with it; two hits of 15 take
    ''' his 20 HP to 0, not below.
    ''' </summary>
    <Fact>
    Public Sub PersistentEnemyChasesTheHeroUntilHeIsDead()
        Game.Start()
        Game.NewMap(30, 11)
        Game.Wall(5, 6)
        Game.Wall(12, 6)
        Dim Enemy As PresistantEnemy = Game.Add(New PresistantEnemy, 7)
        UserCharacter.CurrentHP = 20
        Assert.Equal("DEAD", RenderingSub())
        Assert.Equal(0, UserCharacter.CurrentHP)
        Assert.True(Enemy.MapX > 7 * 16 + 8 + 30)
    End Sub

    ''' <summary>
    ''' One frame with each kind on the hero: its HPEffect is taken, and nothing while the
    ''' cooldown runs.
    ''' </summary>
    <Fact>
    Public Sub ContactTakesEachKindsDamageOutsideTheCooldownOnly()
        Game.Start()
        Dim Kinds() As BaseCreature = {New StupidEnemy, New PresistantEnemy, New MonkeyEnemy, New SpiderEnemy, New Smoke}
        Dim Damage() As Integer = {10, 15, 2, 10, 0}
        For I = 0 To Kinds.Length - 1
            Game.NewMap(30, 9)
            Game.Add(Kinds(I), 9)
            UserCharacter.Unaffected = 0
            Keyboard.Keys(KeyCode.Escape) = True
            Assert.Equal("ESC", RenderingSub())
            Assert.Equal(100 - Damage(I), UserCharacter.CurrentHP)
        Next
        Game.NewMap(30, 9)
        Game.Add(New StupidEnemy, 9)
        Keyboard.Keys(KeyCode.Escape) = True
        RenderingSub()
        Assert.Equal(100, UserCharacter.CurrentHP)
    End Sub

    ''' <summary>
    ''' Job 5: the hero walks over one box of each kind to an Action.
    ''' </summary>
    <Fact>
    Public Sub BoxesGiveTheirContentOnce()
        Game.Start()
        Game.NewMap(40, 6)
        Dim Column As Integer = 8
        For Each Kind As Box.BoxContent In [Enum].GetValues(GetType(Box.BoxContent))
            BoxList.Add(New Box(Kind, Column * 16 + 8, CInt(Game.FloorY)))
            Column += 2
        Next
        Game.Add(New Action, Column + 1).ActionType = "end"
        UserCharacter.CurrentHP = 95
        Keyboard.Keys(KeyCode.Right) = True
        Assert.Equal("end", RenderingSub())
        Assert.True(UserCharacter.HasShoe)
        Assert.Equal(4.0F, UserCharacter.AccX)
        Assert.Equal(100, UserCharacter.CurrentHP)
        Assert.Equal(3, UserCharacter.DynamiteCount)
        Assert.Equal(3, UserCharacter.BouncingBombCount)
        Assert.True(UserCharacter.HasGlove)
        Assert.Contains(Map.MapBlockType.TreeBranches, UserCharacter.StandOnBlocks)
        Assert.All(BoxList, Sub(B) Assert.False(B.IsRendered))
    End Sub

    ''' <summary>
    ''' Job 6: dynamite thrown under a low ceiling drops at a wall beside the hero. Its blast takes
    ''' 10 HP from him and removes the spider beyond him, not the smoke.
    ''' </summary>
    <Fact>
    Public Sub DynamiteBlastHurtsTheHeroAndRemovesEnemiesButNotSmoke()
        Game.Start()
        Game.NewMap(30, 9)
        For X = 8 To 10
            Map.GameMap(X, 13) = Map.MapBlockType.BrickBlock
        Next
        Game.Wall(11, 2)
        Dim Puff As Smoke = Game.Add(New Smoke, 10)
        Game.Add(New SpiderEnemy, 11)
        UserCharacter.DynamiteCount = 3
        UserCharacter.Unaffected = 0
        Keyboard.Keys(KeyCode.D1) = True
        Keyboard.Keys(KeyCode.Space) = True
        Assert.Equal("ESC", Game.PlayFor(3000))
        Assert.Equal(2, UserCharacter.DynamiteCount)
        Assert.Equal(90, UserCharacter.CurrentHP)
        Assert.Equal(Puff, Assert.Single(EnemyList))
    End Sub

    ''' <summary>
    ''' Key 2 and Space throw a bouncing bomb; with no dynamite left, key 1 and Space throw nothing.
    ''' </summary>
    <Fact>
    Public Sub SpaceThrowsTheChosenWeaponWhileSomeIsLeft()
        Game.Start()
        Game.NewMap(30, 9)
        UserCharacter.BouncingBombCount = 1
        Keyboard.Keys(KeyCode.D2) = True
        Keyboard.Keys(KeyCode.Space) = True
        Game.PlayFor(300)
        Assert.IsType(Of IgnitedBouncingBomb)(Assert.Single(DynamiteAndBombList))
        Assert.Equal(0, UserCharacter.BouncingBombCount)

        Game.NewMap(30, 9)
        Keyboard.Keys(KeyCode.D2) = False
        Keyboard.Keys(KeyCode.D1) = True
        Keyboard.Keys(KeyCode.Space) = True
        Game.PlayFor(300)
        Assert.Empty(DynamiteAndBombList)
        Assert.Equal(Box.BoxContent.Dynamite, UserCharacter.CurrentWeapon)
    End Sub

    ''' <summary>
    ''' Job 7: the hero sinks into deep water and, his air used up, loses his last HP there.
    ''' </summary>
    <Fact>
    Public Sub HeroDrownsOnceHisAirIsUsedUp()
        Game.Start()
        Game.NewMap(30, 9)
        For X = 6 To 12
            For Y = 9 To 15
                Map.GameMap(X, Y) = Map.MapBlockType.WaterBlock
            Next
        Next
        UserCharacter.MapY = 13 * 16
        UserCharacter.CurrentHP = 5
        Game.After(500, Sub() UserCharacter.AirCounter -= 30000)
        Assert.Equal("DEAD", RenderingSub())
        Assert.True(UserCharacter.CoveredWithWater)
        Assert.True(UserCharacter.Air <= 0)
    End Sub

    ''' <summary>
    ''' Job 8: the sign's message shows while the hero touches it and goes when he walks off.
    ''' </summary>
    <Fact>
    Public Sub InfoSignShowsItsMessageWhileTouched()
        Game.Start()
        Game.NewMap(40, 6)
        Dim Sign As Info = Game.Add(New Info, 10)
        Dim Stop1 As Action = Game.Add(New Action, 11)
        Keyboard.Keys(KeyCode.Right) = True
        RenderingSub()
        Assert.True(Sign.RenderMsg)
        Assert.True(Sign.MsgTimer > 0)

        EnemyList.Remove(Stop1)
        Game.Add(New Action, 20)
        RenderingSub()
        Assert.False(Sign.RenderMsg)
        Assert.Equal(-1, Sign.MsgTimer)
    End Sub

    ''' <summary>
    ''' Job 9: walking over the button opens every gate named by its text, and no other, so the
    ''' hero passes the first one.
    ''' </summary>
    <Fact>
    Public Sub ButtonOpensEveryGateOfItsName()
        Game.Start()
        Game.NewMap(50, 6)
        Dim Button As OnOffButton = Game.Add(New OnOffButton, 9)
        Button.ObjectToAffact = "door"
        Dim Doors() As Gate = {Game.Add(New Gate, 14), Game.Add(New Gate, 30), Game.Add(New Gate, 38)}
        Doors(0).ObjectName = "door"
        Doors(1).ObjectName = "door"
        Doors(2).ObjectName = "other"
        Game.Add(New Action, 22).ActionType = "through"
        Keyboard.Keys(KeyCode.Right) = True
        Assert.Equal("through", RenderingSub())
        Assert.True(Button.OnState)
        Assert.False(Doors(0).Closed)
        Assert.False(Doors(1).Closed)
        Assert.True(Doors(2).Closed)
    End Sub

    ''' <summary>
    ''' A closed gate pushes back the hero walking into it and the enemy chasing him from the
    ''' other side.
    ''' </summary>
    <Fact>
    Public Sub ClosedGatePushesTheHeroAndCreaturesBack()
        Game.Start()
        Game.NewMap(40, 6)
        Dim Door As Gate = Game.Add(New Gate, 14)
        Dim Enemy As PresistantEnemy = Game.Add(New PresistantEnemy, 20)
        Keyboard.Keys(KeyCode.Right) = True
        Game.PlayFor(3000)
        Assert.True(UserCharacter.MapX <= Door.MapX - (64 + 18) \ 2)
        Assert.InRange(Enemy.MapX, Door.MapX + (64 + 25) \ 2, 20 * 16 + 8 - 30)
    End Sub

    ''' <summary>
    ''' Job 11: the meadow map has a .mp3 and a .jpg beside it, and its music plays through play;
    ''' the caves map has neither.
    ''' </summary>
    <Fact>
    Public Sub MapMusicAndWallpaperComeFromFilesBesideTheMap()
        Game.Start()
        Game.NewMap(30, 9)
        Map.LoadMap(Application.StartupPath & "\maps\meadow.map", UserCharacter, EnemyList, BoxList)
        Assert.True(Map.Wallpaper.UseWallpaper)
        Assert.Equal("ESC", Game.PlayFor(500))
        Assert.True(Map.MapMusic.Playing)

        Map.LoadMap(Application.StartupPath & "\maps\caves.map", UserCharacter, EnemyList, BoxList)
        Assert.False(Map.Wallpaper.UseWallpaper)
        Assert.Null(Map.MapMusic)
    End Sub
End Class
