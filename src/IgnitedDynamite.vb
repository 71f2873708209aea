' A thrown dynamite stick falls without bouncing. It explodes into 100 colored particles on the
' first update after it stands, and it disappears 100 updates later. UpdateLocation drives the
' ignited-to-exploding switch and the countdown. RenderCreature draws the spinning sprite before
' the burst and moves and draws the particles after it.
Imports AgateLib.Geometry
Imports System.Collections.Generic

Public Class IgnitedDynamite
    Inherits BaseCreature
    Public DynamiteMode As DynamiteState
    ''' <summary>
    ''' Decremented on each standing update after the burst. Reaching 0 clears IsRendered.
    ''' </summary>
    Public ExplodingCounter As Integer = 100
    Public Exploded As Boolean = False
    Public Enum DynamiteState : DynamiteStillIgnited = 0 : DynamiteExploding : End Enum
    ''' <summary>
    ''' Parallel per-particle lists indexed together: positions, velocities and colors.
    ''' </summary>
    Dim PixelListX As New List(Of Single) : Dim PixelListY As New List(Of Single)
    Dim PixelListXX As New List(Of Single) : Dim PixelListYY As New List(Of Single)
    Dim PixelColor As New List(Of Color)
    Public Sub New(ByVal X As Integer, ByVal Y As Integer, ByVal AccX As Double, ByVal AccY As Double)
        DynamiteMode = DynamiteState.DynamiteStillIgnited : IsRendered = True : MapX = X : MapY = Y : Me.AccX = AccX : Me.AccY = AccY
        RenderStage = 0 : CreatureWidth = 16 : CreatureHeight = 16 : HalfWidth = CreatureWidth \ 2 : HalfHeight = CreatureHeight \ 2
        ' With bouncing off, the stick lands on the first block from StandOnBlocks that it
        ' reaches.
        IsAffectedByGravity = True : CanBounce = False
        Gravity = 0.1 : MaxGravity = 10 : StandOnBlocks = New List(Of Map.MapBlockType) : StandOnBlocks.Add(Map.MapBlockType.BrickBlock)
        StandOnBlocks.Add(Map.MapBlockType.RocksBlock) : StandOnBlocks.Add(Map.MapBlockType.GrassBlock) : IsStanding = False
        CreatureSprites = GeneralOperations.SpriteList("dynamite-ignited") : CreatureSprites.CurrentFrameIndex = 0
    End Sub

    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        ' Branch order sets the life cycle: hidden, then falling, then exploding once, then
        ' counting down.
        If IsRendered = False Then
        ElseIf IsStanding = False Then
            MyBase.UpdateLocation(Info)
        ElseIf DynamiteMode = DynamiteState.DynamiteStillIgnited Then
            Me.IsAffectedByGravity = False : DynamiteMode = DynamiteState.DynamiteExploding
            Dim rnd As Random = GeneralOperations.RandomNumberGenerator
            For i As Integer = 0 To 99
                ' Particles start at the stick's position. Each velocity component is in (-2, 2].
                ' Colors are full red with low green and blue and a random alpha.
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
            ' Spins one way only, one degree per millisecond, converted to radians.
            CreatureSprites.RotationAngle = (Environment.TickCount Mod 360) / 180 * Math.PI
            MyBase.RenderCreature()
        Else
            ' Particle positions advance here, once per render call, not in UpdateLocation.
            For i = 0 To PixelListX.Count - 1
                PixelListX(i) += PixelListXX(i) : PixelListY(i) += PixelListYY(i)
                AgateLib.DisplayLib.Display.FillRect(CInt(PixelListX(i) - Map.ViewX1 + Map.ViewXShift - Me.HalfWidth), CInt(PixelListY(i) - Map.ViewY1 + Map.ViewYShift - Me.HalfHeight), 2, 2, Me.PixelColor(i))
            Next
        End If
    End Sub
End Class
