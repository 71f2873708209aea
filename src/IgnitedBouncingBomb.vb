' A thrown bomb falls under gravity and bounces until it settles, then bursts into 100 colored
' particles. After the burst it keeps counting down until it stops being drawn. UpdateLocation
' runs the physics through the base class while the bomb is airborne, and it switches the bomb
' from ignited to exploding. RenderCreature draws either the spinning sprite or the particles.
' Particles move only when rendered, so their speed follows the number of render calls.
Imports AgateLib.Geometry
Imports System.Collections.Generic

Public Class IgnitedBouncingBomb
    Inherits BaseCreature
    Public DynamiteMode As DynamiteState
    ''' <summary>
    ''' Counts update calls after the burst. After 100 calls IsRendered is cleared and the bomb
    ''' vanishes.
    ''' </summary>
    Public ExplodingCounter As Integer = 100
    Public Exploded As Boolean = False
    Public Enum DynamiteState : DynamiteStillIgnited = 0 : DynamiteExploding : End Enum
    ''' <summary>
    ''' Parallel lists for particle position, per-frame velocity and color, all sharing one index.
    ''' They are filled once, at the burst.
    ''' </summary>
    Dim PixelListX As New List(Of Single) : Dim PixelListY As New List(Of Single)
    Dim PixelListXX As New List(Of Single) : Dim PixelListYY As New List(Of Single)
    Dim PixelColor As New List(Of Color)
    Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal AccX As Double, ByVal AccY As Double)
        DynamiteMode = DynamiteState.DynamiteStillIgnited : IsRendered = True : MapX = X : MapY = Y : Me.AccX = AccX : Me.AccY = AccY
        RenderStage = 0 : CreatureWidth = 16 : CreatureHeight = 16 : HalfWidth = CreatureWidth \ 2 : HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = True : CanBounce = True
        Gravity = 0.1 : MaxGravity = 10 : StandOnBlocks = New List(Of Map.MapBlockType) : StandOnBlocks.Add(Map.MapBlockType.BrickBlock)
        StandOnBlocks.Add(Map.MapBlockType.RocksBlock) : StandOnBlocks.Add(Map.MapBlockType.GrassBlock) : IsStanding = False
        CreatureSprites = GeneralOperations.SpriteList("bomb-ignited") : CreatureSprites.CurrentFrameIndex = 0
    End Sub
    ''' <summary>
    ''' Together with OldTime, remembers the previous update's state so the code can tell when the
    ''' bomb has stopped moving vertically.
    ''' </summary>
    Dim OldYValue As Integer = 0
    Dim OldTime As Integer = 0
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        ' Bounce damping: the bomb counts as settled when it moved under 2 pixels vertically and
        ' AccY rounds to zero (for example 0.4). If it stays settled for more than 1000 ms,
        ' CanBounce is turned off so it can land. Any larger move resets the timer.
        Dim deltaY As Integer = CInt(Me.MapY - Me.OldYValue)
        If deltaY < 0 Then deltaY = -deltaY
        If deltaY < 2 Then
            Dim YSpeed As Integer = CInt(Me.AccY)
            If YSpeed < 0 Then YSpeed = -YSpeed
            If YSpeed < 0.5 Then
                If Me.OldTime = 0 Then
                    Me.OldTime = Environment.TickCount
                ElseIf Environment.TickCount - Me.OldTime > 1000 Then
                    Me.CanBounce = False
                End If
            End If
        Else
            Me.OldTime = 0
        End If
        Me.OldYValue = CInt(Me.MapY)


        ' Order matters here. An unrendered bomb does nothing. An airborne bomb uses base physics.
        ' The first standing update makes it explode. Later standing updates count down.
        If IsRendered = False Then
        ElseIf IsStanding = False Then
            MyBase.UpdateLocation(Info)
        ElseIf DynamiteMode = DynamiteState.DynamiteStillIgnited Then
            Me.IsAffectedByGravity = False : DynamiteMode = DynamiteState.DynamiteExploding
            Dim rnd As Random = GeneralOperations.RandomNumberGenerator
            For i As Integer = 0 To 99
                ' Each velocity component falls in (-2, 2] pixels per frame. Colors have a random
                ' alpha of 0–254, full red, and green and blue of 0–49, giving reddish sparks.
                PixelListX.Add(MapX) : PixelListY.Add(MapY) : PixelListXX.Add(2 - rnd.NextDouble * 4) : PixelListYY.Add(2 - rnd.NextDouble * 4)
                PixelColor.Add(Color.FromArgb(rnd.Next(0, 255), 255, rnd.Next(0, 50), rnd.Next(0, 50)))
            Next : Exploded = True
        ElseIf IsStanding Then
            ExplodingCounter -= 1
            If ExplodingCounter = 0 Then IsRendered = False
        End If
    End Sub

    Public Overrides Sub RenderCreature()
        If IsRendered = False Then Exit Sub
        If Me.DynamiteMode = DynamiteState.DynamiteStillIgnited Then
            ' The spin direction follows the sign of AccX. TickCount Mod 360 is treated as degrees
            ' and converted to radians, so one turn takes 360 ms.
            If Me.AccX > 0 Then
                CreatureSprites.RotationAngle = (-Environment.TickCount Mod 360) / 180 * Math.PI
            Else
                CreatureSprites.RotationAngle = (Environment.TickCount Mod 360) / 180 * Math.PI
            End If
            MyBase.RenderCreature()

        Else
            ' Each render call advances every particle by its velocity. It then draws the particle
            ' as a 2×2 rectangle in screen coordinates, offset by the view and half the bomb size.
            For i = 0 To PixelListX.Count - 1
                PixelListX(i) += PixelListXX(i) : PixelListY(i) += PixelListYY(i)
                AgateLib.DisplayLib.Display.FillRect(CInt(PixelListX(i) - Map.ViewX1 + Map.ViewXShift - Me.HalfWidth), CInt(PixelListY(i) - Map.ViewY1 + Map.ViewYShift - Me.HalfHeight), 2, 2, Me.PixelColor(i))
            Next
        End If
    End Sub
End Class
