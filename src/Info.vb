' Sign that pulses in and out and shows Message in a box above itself. The text is typed out one
' character every 100 ms from construction and fades in as it grows. It keeps the base update,
' which with zero velocity and no gravity only applies the map-edge cut-off.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.ApplicationLib
Imports AgateLib.InputLib
Imports System.Windows.Forms
Public Class Info
    Inherits BaseCreature
    Public Message As String = "..."
    Public MsgTimer As Long = 0
    Public RenderMsg As Boolean = True
    Private TextSurface As FontSurface = New FontSurface("Times", 10, FontStyle.Bold)
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0
    Public Sub New()
        ' The typing effect is timed from here, so the message starts revealing as soon as the
        ' sign is created.
        MsgTimer = Environment.TickCount
        Me.CreatureType = CretureTypeEnum.CreatureType_Info
        Me.HPEffect = 0
        Me.IsRendered = True
        Me.AccX = 0
        Me.AccY = 0
        Me.RenderStage = 0
        Me.CreatureWidth = 16
        Me.CreatureHeight = 16
        Me.HalfWidth = CreatureWidth \ 2
        Me.HalfHeight = CreatureHeight \ 2
        Me.IsAffectedByGravity = False
        Me.CanBounce = False
        Me.Gravity = 0
        Me.MaxGravity = 0
        Me.StandOnBlocks = New List(Of MapBlockType)
        CreatureSprites = SpriteList.Item("info")
        CreatureSprites.CurrentFrameIndex = 0

    End Sub


    Public Overrides Sub RenderCreature()
        ' Triangle wave over two seconds: the value falls from 1 to 0 during each second, and is
        ' flipped in even seconds. At tick 2250 it is 0.75, and because second 2 is even it
        ' becomes 0.25, so the sign fades in during even seconds and out during odd ones.
        Dim CurrentAlpha As Double = 1.0 - (Environment.TickCount Mod 1000) / 1000.0
        If Environment.TickCount \ 1000 Mod 2 = 0 Then CurrentAlpha = 1.0 - CurrentAlpha

        If Not Me.IsRendered Then Return
        If Me.MapX < ViewX1 Or Me.MapX > ViewX2 Or Me.MapY < ViewY1 Or Me.MapY > ViewY2 Then Return
        CreatureSprites.CurrentFrameIndex = Me.RenderStage
        CreatureSprites.Alpha = CurrentAlpha
        If (Me.RenderMsg) Then
            ' The box is sized once for the full message plus 2 pixels of padding on each side, so
            ' it does not grow while the text types out.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(Me.Message) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(Me.Message) + 4
            End If
            ' The box is centred horizontally on the sprite's left edge, and its bottom sits 32
            ' pixels above the sprite's top.
            Dim NewX As Long = CLng(Me.MapX - ViewX1 + ViewXShift - Me.HalfWidth + Me.SpriteXShift - MsgBoxWidth \ 2)
            Dim NewY As Long = CLng(Me.MapY - ViewY1 + ViewYShift - Me.CreatureHeight + Me.SpriteYShift - 32 - MsgBoxHeight)
            Display.DrawRect(CInt(NewX), CInt(NewY), MsgBoxWidth, MsgBoxHeight, Color.White)
            Display.FillRect(CInt(NewX + 1), CInt(NewY + 1), MsgBoxWidth - 1, MsgBoxHeight - 1, Color.Black)

            ' Number of characters revealed so far. For the default "..." after 150 ms, Write is
            ' 1, so one dot is drawn at alpha 1/3*255 = 85; from 300 ms on, the whole text is
            ' drawn fully opaque.
            Dim Write As Long = (Environment.TickCount - Me.MsgTimer) \ 100
            If (Write < Me.Message.Length) Then
                TextSurface.Color = Color.FromArgb(CInt(Write / Message.Length * 255), 255, 255, 255)
                TextSurface.DrawText(NewX + 2, NewY + 2, Me.Message.Substring(0, Write))
            Else
                TextSurface.Color = Color.FromArgb(255, 255, 255, 255)
                TextSurface.DrawText(NewX + 2, NewY + 2, Me.Message)
            End If
            ' While the message shows, the sign is drawn at half its pulsing alpha.
            CreatureSprites.Alpha = CreatureSprites.Alpha / 2.0
        End If
        CreatureSprites.Draw(Me.MapX - ViewX1 + ViewXShift - Me.HalfWidth + Me.SpriteXShift, Me.MapY - ViewY1 + ViewYShift - Me.CreatureHeight + Me.SpriteYShift)
    End Sub

End Class
