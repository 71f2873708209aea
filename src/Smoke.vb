' Smoke puff that stays anchored at MapX/MapY and animates only while being drawn. UpdateLocation
' does nothing, so all motion lives in RenderCreature. Roughly every 500 ms it restarts a puff at
' the anchor with a random sideways and vertical speed. Each frame it pulls the sideways speed
' back toward the anchor and fades the sprite out over those 500 ms.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Public Class Smoke
    Inherits BaseCreature
    Private TimeCounter As Long
    Sub New()
        MyBase.CreatureType = CretureTypeEnum.CreatureType_Smoke
        MyBase.HPEffect = 0
        MyBase.IsRendered = True
        MyBase.AccX = 0
        MyBase.AccY = 0
        MyBase.RenderStage = 0
        MyBase.CreatureWidth = 16
        MyBase.CreatureHeight = 16
        MyBase.HalfWidth = MyBase.CreatureWidth \ 2
        MyBase.HalfHeight = MyBase.CreatureHeight \ 2
        MyBase.IsAffectedByGravity = False
        MyBase.CanBounce = False
        MyBase.Gravity = 0
        MyBase.MaxGravity = 0
        MyBase.StandOnBlocks = New List(Of Map.MapBlockType)()
        ' Backdated past 500 ms, so the first draw starts the puff at its anchor.
        TimeCounter = Environment.TickCount - 501
        CreatureSprites = SpriteList.Item("smoke")
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        Return
    End Sub
    ''' <summary>
    ''' Current puff position in map units, kept apart from the fixed anchor; being Long, each
    ''' step's fractional result is rounded on assignment.
    ''' </summary>
    Private TmpX As Long = 0
    Private TmpY As Long = 0
    Public Overrides Sub RenderCreature()
        Dim Alpha As Double
        If (Environment.TickCount - TimeCounter > 500) Then
            TmpX = MapX
            TmpY = MapY
            ' Subtracting 0 to 99 ms starts each new puff already partly faded, so successive
            ' puffs don't line up.
            TimeCounter = Environment.TickCount - GeneralOperations.RandomNumberGenerator.Next(0, 100)
            ' Here / is floating division, so AccX is 1.0 to about 1.4; it turns negative when the
            ' roll is 51 to 99, 49 chances in 100.
            AccX = 1 + GeneralOperations.RandomNumberGenerator.Next(0, 200) / 500
            If (GeneralOperations.RandomNumberGenerator.Next(0, 100) > 50) Then
                AccX = -AccX
            End If
            AccY = -1 - GeneralOperations.RandomNumberGenerator.Next(0, 200) / 500
        End If
        ' Sideways speed is always pulled toward the anchor, so the puff sways. For example, AccX
        ' 1.2 at the anchor with GameTimeDiff 1 becomes 1.3 and moves TmpX one unit right. From
        ' then on AccX loses 0.1 per frame until the puff heads back.
        If (TmpX > MapX) Then
            AccX = AccX - 0.1 * GeneralOperations.GameTimeDiff
        End If
        If (TmpX <= MapX) Then
            AccX = AccX + 0.1 * GeneralOperations.GameTimeDiff
        End If
        TmpX = TmpX + GeneralOperations.GameTimeDiff * AccX
        TmpY = TmpY + GeneralOperations.GameTimeDiff * AccY
        ' Alpha falls linearly with age: 250 ms after a reset it is 0.5, nearing 0 just before the
        ' next reset.
        Alpha = 1 - (Environment.TickCount - TimeCounter) / 500
        If Not MyBase.IsRendered Then
        Else
            ' Culling tests the anchor, not the drifting puff position.
            If MapX < Map.ViewX1 Or MapX > Map.ViewX2 Or MapY < Map.ViewY1 Or MapY > Map.ViewY2 Then
                Return
            End If
            CreatureSprites.CurrentFrameIndex = RenderStage
            CreatureSprites.Alpha = Alpha
            CreatureSprites.Draw(TmpX - Map.ViewX1 + Map.ViewXShift - HalfWidth + SpriteXShift, TmpY - Map.ViewY1 + Map.ViewYShift - CreatureHeight + SpriteYShift)
        End If
    End Sub
End Class
