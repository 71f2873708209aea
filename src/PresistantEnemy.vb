''' <summary>
''' Enemy that chases the hero passed in Info, which must be a Hero. Each update it jumps more often
''' when the hero's MapY is smaller than its own. Every 201 to 299 calls it turns toward the hero's
''' MapX and walks there at speed 2. It then picks a sprite stage from airborne state, direction and
''' position, and passes the same Info on to the base update.
''' </summary>
Public Class PresistantEnemy
    Inherits BaseCreature
    Private R As System.Random
    Private SideCounter As Integer
    Private Side As Integer
    Sub New()
        R = GeneralOperations.RandomNumberGenerator
        CreatureType = CretureTypeEnum.CreatureType_PresistantEnemy
        HPEffect = 15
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
        CreatureWidth = 25
        CreatureHeight = 32
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True
        CanBounce = False
        Gravity = 0.1F
        MaxGravity = 10
        CreatureSprites = SpriteList.Item("presistant enemy")
        CreatureSprites.CurrentFrameIndex = 1
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        Dim ThisHero As Hero = Info
        If IsStanding Then
            If MapY > ThisHero.MapY Then
                ' Above 900 accepts 99 of 1000 rolls, about 10% per standing update; otherwise
                ' only 996 to 999, 4 in 1000, give the lower jump.
                If R.Next(0, 1000) > 900 Then
                    AccY = -3.1F
                End If
            Else
                If R.Next(0, 1000) > 995 Then
                    AccY = -3
                End If
            End If
        End If

        SideCounter -= 1
        If SideCounter <= 0 Then
            ' Next(1, 100) is 1 to 99, so the heading is kept for 201 to 299 calls before it is
            ' re-aimed; SideCounter starts at 0, so the first call aims immediately.
            SideCounter = R.Next(1, 100) + 200
            If MapX < ThisHero.MapX Then
                Side = 0
            Else
                Side = 1
            End If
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

        If IsStanding = False Then
            If Direction = CreatueXDirection.LeftDirection Then
                ' Airborne stages are 3 facing right and 7 facing left.
                RenderStage = 7
            Else
                RenderStage = 3
            End If
        Else
            If AccX <> 0 Then
                ' Walking frames follow distance, not time: every 10 units of MapX step through
                ' stages 2, 0, 2, 1. For example, MapX 135 gives 13 Mod 4 = 1, which is stage 0.
                ' Facing left adds 4, giving 6, 4, 6, 5.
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
