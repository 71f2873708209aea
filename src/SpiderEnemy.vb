' Spider that hangs from a thread and moves only vertically through a four-state cycle. It waits
' at its starting height, drops a random distance, waits, then climbs back. UpdateLocation drives
' the cycle itself and never calls the base update, so only MapY changes. RenderCreature draws the
' thread from the recorded start height down to the spider, then the sprite over it.
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Public Class SpiderEnemy
    Inherits BaseCreature
    ''' <summary>
    ''' -1 marks that the starting point is not yet recorded; the first update replaces it with the
    ''' spawn position.
    ''' </summary>
    Private BaseNetX As Integer = -1
    Private BaseNetY As Integer = -1
    Private NextNetX As Integer = -1
    Private NextNetY As Integer = -1
    Private Timer As Integer = -1
    ''' <summary>
    ''' Cycle state: 0 waiting at the top, 1 descending, 2 waiting at the bottom, 3 climbing.
    ''' </summary>
    Private DownOrUp As Integer = -1
    Sub New()
        MyBase.CreatureType = CretureTypeEnum.CreatureType_SpiderEnemy
        MyBase.HPEffect = 10
        MyBase.IsRendered = True
        MyBase.MapX = 50
        MyBase.MapY = 30
        MyBase.AccY = 0
        MyBase.StandOnBlocks = New System.Collections.Generic.List(Of Map.MapBlockType)()
        MyBase.Direction = CreatueXDirection.RightDirection
        MyBase.RenderStage = 0
        MyBase.CreatureWidth = 40
        MyBase.CreatureHeight = 34
        MyBase.HalfWidth = (MyBase.CreatureWidth \ 2)
        MyBase.HalfHeight = (MyBase.CreatureHeight \ 2)
        MyBase.IsAffectedByGravity = False
        MyBase.CanBounce = False
        CreatureSprites = SpriteList.Item("spider")
        CreatureSprites.CurrentFrameIndex = 1
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        If BaseNetX = -1 Then
            BaseNetX = MapX
            BaseNetY = MapY
            NextNetX = MapX
            NextNetY = MapY + 128
            DownOrUp = 0
            Timer = Environment.TickCount
        End If
        If DownOrUp = 0 Then
            ' A fresh 0 to 999 roll is added on every call, so the wait can end once about 2000 ms
            ' have passed and always ends after 3000 ms.
            If Environment.TickCount - Timer + GeneralOperations.RandomNumberGenerator.Next(0, 1000) > 3000 Then
                DownOrUp = 1
                Timer = Environment.TickCount
                ' The drop target is 0 to 127 units below the current height, replacing the 128
                ' set on the first call.
                NextNetY = MapY + GeneralOperations.RandomNumberGenerator.Next(0, 128)
            End If
        ElseIf DownOrUp = 1 Then
            Dim TmpD As Integer = GeneralOperations.GameTimeDiff
            ' Capping the step at 1 keeps a long frame from causing a large jump: at most 3 units
            ' down or 1 up per call.
            If TmpD > 1 Then TmpD = 1
            MapY += 3 * TmpD
            ' The >= test is needed because 3-unit steps can pass the target by up to 2.
            If MapY >= NextNetY Then
                DownOrUp = 2
                Timer = Environment.TickCount
            End If
        ElseIf DownOrUp = 2 Then
            If Environment.TickCount - Timer + GeneralOperations.RandomNumberGenerator.Next(0, 1000) > 3000 Then
                DownOrUp = 3
                Timer = Environment.TickCount
            End If
        ElseIf DownOrUp = 3 Then
            Dim TmpD As Integer = GeneralOperations.GameTimeDiff
            If TmpD > 1 Then TmpD = 1
            MapY -= 1 * TmpD
            If MapY <= BaseNetY Then
                DownOrUp = 0
            End If
            ' Timer is refreshed on every climbing step, so the top wait is counted from arrival.
            Timer = Environment.TickCount
        End If
    End Sub
    Public Overrides Sub RenderCreature()
        If MyBase.IsRendered = False Then
            Return
        End If
        If MapX < Map.ViewX1 Or MapX > Map.ViewX2 Or MapY < Map.ViewY1 Or MapY > Map.ViewY2 Then
            Return
        End If
        ' MapX/MapY is the sprite's bottom centre; X1/Y1 are its top-left corner on screen.
        Dim X1 As Long = MapX - Map.ViewX1 + Map.ViewXShift - HalfWidth + SpriteXShift
        Dim Y1 As Long = MapY - Map.ViewY1 + Map.ViewYShift - CreatureHeight + SpriteYShift

        ' The thread runs from the body's centre, 2 pixels left of middle, up to 20 pixels above
        ' the start height on screen. Drawing it before the sprite puts the body over the line.
        Dim A As Point = New Point(X1 + HalfWidth - 2, Y1 + HalfHeight)
        Dim B As Point = New Point(X1 + HalfWidth - 2, BaseNetY - Map.ViewY1 + Map.ViewYShift - 20)

        Display.DrawLine(A, B, Color.FromArgb(200, 255, 255, 255))

        CreatureSprites.CurrentFrameIndex = RenderStage
        CreatureSprites.Draw(X1, Y1)
    End Sub
End Class
