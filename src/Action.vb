' Defines an on-map marker creature that is drawn as a pulsing sprite and can show a caption above
' it. The caption text, held in ActionType, appears one character at a time inside a black box
' with a white border. The constructor records when the typing starts and sets up fixed 16x16
' physics-free bounds. RenderCreature then derives all timing from Environment.TickCount on each
' call.
Imports AgateLib
Imports AgateLib.InputLib
Imports AgateLib.DisplayLib
Imports AgateLib.Sprites
Imports AgateLib.Geometry
Public Class Action
    Inherits BaseCreature

    Public ActionType As String = "..."
    ''' <summary>
    ''' Tick count at construction; the typed-out length of the caption is measured from here.
    ''' </summary>
    Public MsgTimer As Long = 0
    Public RenderMsg As Boolean = True
    Private Shared TextSurface As FontSurface
    ''' <summary>
    ''' Zero means the box has not been measured; it is sized from the text on the first render that
    ''' shows the message.
    ''' </summary>
    Private MsgBoxWidth As Integer = 0
    Private MsgBoxHeight As Integer = 0

    Public Sub New()
        MsgTimer = Environment.TickCount
        ' One font is shared by every instance and is created by the first constructor call.
        If TextSurface Is Nothing Then TextSurface = New FontSurface("Times", 10, FontStyle.Bold)

        CreatureType = CretureTypeEnum.CreatureType_Action
        HPEffect = 0


        IsRendered = True

        AccX = 0
        AccY = 0

        RenderStage = 0

        CreatureWidth = 16
        CreatureHeight = 16
        HalfWidth = CreatureWidth \ 2
        HalfHeight = CreatureHeight \ 2
        IsAffectedByGravity = False
        CanBounce = False
        Gravity = 0
        MaxGravity = 0
        StandOnBlocks = New List(Of Map.MapBlockType)

        CreatureSprites = SpriteList("action")
        CreatureSprites.CurrentFrameIndex = 0
    End Sub

    Public Overrides Sub RenderCreature()
        ' The alpha is a triangle wave with a 2-second period: at tick 2250 it is 0.25, and at
        ' tick 3250 it is 0.75.
        Dim alpha As Double = (Environment.TickCount Mod 1000) / 1000
        alpha = 1 - alpha
        If (Environment.TickCount \ 1000) Mod 2 = 0 Then
            alpha = 1 - alpha
        End If

        If IsRendered = False Then
            Return
        Else
            ' Creatures outside the view rectangle are skipped entirely, including their message
            ' box.
            If MapX < Map.ViewX1 Or MapX > Map.ViewX2 Or MapY < Map.ViewY1 Or MapY > Map.ViewY2 Then
                Return
            Else
                CreatureSprites.CurrentFrameIndex = RenderStage
                CreatureSprites.Alpha = alpha
                If RenderMsg Then

                    If MsgBoxWidth = 0 Then
                        MsgBoxWidth = TextSurface.StringDisplayWidth(ActionType) + 4
                        MsgBoxHeight = TextSurface.StringDisplayHeight(ActionType) + 4
                    End If
                    Dim render_x As Long = CLng(MapX - Map.ViewX1 + Map.ViewXShift - HalfWidth + SpriteXShift - MsgBoxWidth \ 2)
                    ' The box is placed 32 pixels above the sprite's top edge, with its bottom
                    ' edge at that height.
                    Dim render_y As Long = CLng(MapY - Map.ViewY1 + Map.ViewYShift - CreatureHeight + SpriteYShift - 32 - MsgBoxHeight)

                    Display.DrawRect(CInt(render_x), CInt(render_y), MsgBoxWidth, MsgBoxHeight, Color.White)
                    Display.FillRect(CInt(render_x + 1), CInt(render_y + 1), MsgBoxWidth - 1, MsgBoxHeight - 1, Color.Black)
                    ' One more character is revealed every 100 ms. With "Jump" and 350 ms elapsed,
                    ' len is 3, so "Jum" is drawn at alpha 191.
                    Dim len As Long = (Environment.TickCount - MsgTimer) \ 100

                    If len < ActionType.Length Then
                        TextSurface.Color = Color.FromArgb(CInt(len / ActionType.Length * 255), 255, 255, 255)
                        TextSurface.DrawText(render_x + 2, render_y + 2, ActionType.Substring(0, CInt(len)))
                    Else
                        TextSurface.Color = Color.FromArgb(255, 255, 255, 255)
                        TextSurface.DrawText(render_x + 2, render_y + 2, ActionType)
                    End If
                    ' While the caption is shown, the sprite is dimmed to half its pulsing alpha.
                    CreatureSprites.Alpha = CreatureSprites.Alpha / 2
                End If
                CreatureSprites.Draw(MapX - Map.ViewX1 + Map.ViewXShift - HalfWidth + SpriteXShift, MapY - Map.ViewY1 + Map.ViewYShift - CreatureHeight + SpriteYShift)
            End If
        End If

    End Sub

End Class
