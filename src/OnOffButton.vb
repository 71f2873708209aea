' Switch object that shows as one of two frames: OnState selects frame 1 and off selects frame 0
' on each update. It never moves, because the override replaces the base physics. Until its first
' update, it draws a white-outlined black label above itself naming ObjectToAffact, since
' UpdateLocation turns DebugRender off. Its 27 by 15 box gives HalfWidth 13 through integer
' division.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.ApplicationLib
Imports AgateLib.InputLib
Imports System.Windows.Forms
Public Class OnOffButton
    Inherits BaseCreature
    Public ObjectToAffact As String = ""
    Public DebugRender As Boolean = True
    Private TextSurface As FontSurface = New FontSurface("Times", 10, FontStyle.Bold)
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0
    Public OnState As Boolean = False
    Public LastTimeCollide As Boolean = False
    Public Sub New()

        Me.CreatureType = CretureTypeEnum.CreatureType_OnOffButton
        Me.HPEffect = 0
        Me.IsRendered = True
        Me.AccX = 0
        Me.AccY = 0
        Me.RenderStage = 0
        Me.CreatureWidth = 27
        Me.CreatureHeight = 15
        Me.HalfWidth = CreatureWidth \ 2
        Me.HalfHeight = CreatureHeight \ 2
        Me.IsAffectedByGravity = False
        Me.CanBounce = False
        Me.Gravity = 0
        Me.MaxGravity = 0
        Me.StandOnBlocks = New List(Of MapBlockType)
        CreatureSprites = SpriteList.Item("on-off-button")
        CreatureSprites.CurrentFrameIndex = 0

    End Sub

    ''' <summary>
    ''' Does not call the base update, so the button never moves, falls or is cut off at map edges.
    ''' </summary>
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        Me.DebugRender = False
        If Me.OnState Then
            Me.RenderStage = 1
        Else
            Me.RenderStage = 0
        End If
    End Sub
    Public Overrides Sub RenderCreature()
        If Not Me.IsRendered Then Return
        If Me.MapX < ViewX1 Or Me.MapX > ViewX2 Or Me.MapY < ViewY1 Or Me.MapY > ViewY2 Then Return
        If DebugRender = True Then
            ' A MsgBoxWidth of 0 means the label is not yet measured. It is sized once from
            ' ObjectToAffact, with 2 pixels of padding on each side, and then reused.
            If MsgBoxWidth = 0 Then
                MsgBoxWidth = TextSurface.StringDisplayWidth(ObjectToAffact) + 4
                MsgBoxHeight = TextSurface.StringDisplayHeight(ObjectToAffact) + 4
            End If

            ' The label is centred horizontally on the sprite's left edge, and its bottom sits 32
            ' pixels above the sprite's top.
            Dim NewX As Long = CLng(Me.MapX - ViewX1 + ViewXShift - Me.HalfWidth + SpriteXShift - MsgBoxWidth \ 2)
            Dim NewY As Long = CLng(Me.MapY - ViewY1 + ViewYShift - Me.CreatureHeight + SpriteYShift - 32 - MsgBoxHeight)
            Display.DrawRect(CInt(NewX), CInt(NewY), MsgBoxWidth, MsgBoxHeight, Color.White)
            Display.FillRect(CInt(NewX + 1), CInt(NewY + 1), MsgBoxWidth - 1, MsgBoxHeight - 1, Color.Black)
            TextSurface.Color = Color.FromArgb(255, 255, 255, 255)
            TextSurface.DrawText(NewX + 2, NewY + 2, ObjectToAffact)
        End If
        ' The frame chosen by the latest UpdateLocation is applied just before drawing.
        CreatureSprites.CurrentFrameIndex = Me.RenderStage
        CreatureSprites.Draw(Me.MapX - ViewX1 + ViewXShift - Me.HalfWidth + Me.SpriteXShift, Me.MapY - ViewY1 + ViewYShift - Me.CreatureHeight + Me.SpriteYShift)
    End Sub
End Class
