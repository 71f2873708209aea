''' <summary>
''' Wandering enemy that walks all the time and jumps at random, with no regard for the hero. Every
''' 300 calls it re-rolls between walking right and left at speed 2. While standing, each call has a
''' 9 in 1000 chance of a jump with AccY -3.1. Sprite stages follow the same scheme as
''' PresistantEnemy, and the base update runs last with the unchanged Info.
''' </summary>
Public Class StupidEnemy
    Inherits BaseCreature
    Private R As System.Random
    Private SideCounter As Integer
    Private Side As Integer
    Sub New()
        R = GeneralOperations.RandomNumberGenerator
        CreatureType = CretureTypeEnum.CreatureType_StupidEnemy
        HPEffect = 10
        IsRendered = True
        MapX = 50
        MapY = 30
        AccY = 0
        StandOnBlocks = New System.Collections.Generic.List(Of Map.MapBlockType)()
        StandOnBlocks.Add(Map.MapBlockType.BrickBlock)
        StandOnBlocks.Add(Map.MapBlockType.RocksBlock)
        StandOnBlocks.Add(Map.MapBlockType.GrassBlock)
        Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        CreatureWidth = 22
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1F
        MaxGravity = 10
        CreatureSprites = SpriteList.Item("stupid enemy")
        CreatureSprites.CurrentFrameIndex = 1
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        If IsStanding Then
            ' Rolls 991 to 999 start a jump, 9 of the 1000 values Next(0, 1000) can return.
            If R.Next(0, 1000) > 990 Then
                AccY = -3.1F
            End If
        End If

        ' SideCounter starts at 0, so the first call picks a direction at once.
        SideCounter -= 1
        If SideCounter <= 0 Then
            SideCounter = 300
            Side = R.Next(0, 10) Mod 2
        End If
        AccX = 0
        If Side = 0 Then
            AccX = 2
            Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            AccX = -2
            Direction = CreatueXDirection.LeftDirection
        End If

        ' Airborne stages are 3 facing right and 7 facing left.
        If IsStanding = False Then
            If Direction = CreatueXDirection.LeftDirection Then
                RenderStage = 7
            Else
                RenderStage = 3
            End If
        Else
            If AccX <> 0 Then
                ' The stage cycles 2, 0, 2, 1 every 10 units of MapX. For example, MapX 47 gives 4
                ' Mod 4 = 0, which is stage 2. Facing left adds 4.
                Dim Num As Integer = (MapX \ 10) Mod 4
                If Num = 0 Then RenderStage = 2
                If Num = 1 Then RenderStage = 0
                If Num = 2 Then RenderStage = 2
                If Num = 3 Then RenderStage = 1
                If Direction = CreatueXDirection.LeftDirection Then RenderStage += 4
            Else
                If Direction = CreatueXDirection.LeftDirection Then
                    RenderStage = 6
                Else
                    RenderStage = 2
                End If
            End If
        End If
        MyBase.UpdateLocation(Info)
    End Sub
End Class
