' Player character. Each update reads the keyboard to set velocity, facing and weapon; in demo
' mode it keeps AccX as given and only faces along it. It then hands movement to
' BaseCreature.UpdateLocation and picks an animation frame from the result. It also runs an air
' timer that drains HP while submerged, a countdown that makes the sprite blink, and a running
' sound for walking on solid ground. Frames 0 to 3 face right, and 4 to 7 show the same poses
' facing left.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.ApplicationLib
Imports AgateLib.InputLib
Imports AgateLib.AudioLib
Imports System.Windows.Forms
Public Class Hero
    Inherits BaseCreature

    Public MaxHP As Integer = 100
    Public CurrentHP As Integer = 100
    ''' <summary>
    ''' Counts down by 1 per update to 0; while it is positive, RenderCreature skips every other
    ''' frame so the hero blinks.
    ''' </summary>
    Public Unaffected As Single = 100
    Public HasShoe As Boolean = False

    Public DynamiteCount As Integer = 0
    Public BouncingBombCount As Integer = 0
    Public CurrentWeapon As Box.BoxContent = Box.BoxContent.Empty
    Public HasGlove As Boolean = False
    ''' <summary>
    ''' Tick count when the hero was last out of water; Air holds the remaining milliseconds, out of
    ''' 30000.
    ''' </summary>
    Public AirCounter As Long = Environment.TickCount
    Public Air As Integer = 30000
    Public IsInDemoMode As Boolean = False

    Public RunningSound As SoundBuffer
    Public Sub New()
        Me.CreatureType = CretureTypeEnum.CreatureType_Hero
        Me.IsRendered = True
        Me.MapX = 50
        Me.MapY = 30
        Me.AccY = 0
        Me.StandOnBlocks = New List(Of MapBlockType)
        Me.StandOnBlocks.Add(MapBlockType.BrickBlock)
        Me.StandOnBlocks.Add(MapBlockType.RocksBlock)
        Me.StandOnBlocks.Add(MapBlockType.GrassBlock)

        Me.Direction = CreatueXDirection.RightDirection
        Me.RenderStage = 0
        Me.CreatureWidth = 18
        Me.SpriteXShift = -2
        Me.CreatureHeight = 32
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2
        Me.IsAffectedByGravity = True
        Me.CanBounce = False
        Me.Gravity = 0.1F
        Me.MaxGravity = 10
        CreatureSprites = SpriteList.Item("hero")
        CreatureSprites.CurrentFrameIndex = 1
        Me.RunningSound = New SoundBuffer(Application.StartupPath + "\audio\run.wav")
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        Dim XBeforeMove As Single
        Dim PlayRunningSound As Boolean = False
        If Not IsInDemoMode Then
            If Me.CoveredWithWater Then
                ' Air is 30000 minus the milliseconds spent submerged; after 31000 ms it reads
                ' -1000, and from then on every update removes 5 HP.
                Me.Air = 30000 - (Environment.TickCount - Me.AirCounter)
                If Me.Air <= 0 Then
                    Me.CurrentHP -= 5
                End If
            Else
                Me.Air = 30000
                Me.AirCounter = Environment.TickCount
            End If


            ' A jump starts only if the previous base update found a floor, giving an upward
            ' velocity of 3.1.
            If Keyboard.Keys(KeyCode.Up) Then
                'slma treba da znam dali staoi na cvrsto tloo1?!
                ' pa e dodeka i ne presmetna pozicija 
                If (Me.IsStanding = True) Then Me.AccY = -3.1F
            End If


            ' AccX is reset on every update, so the hero moves only while a key is held. With both
            ' keys down, Left wins because it is checked last. The shoe raises the speed from 3 to
            ' 4.
            Me.AccX = 0
            If (Keyboard.Keys(KeyCode.Right)) Then
                Me.AccX = 3
                If (Me.HasShoe) Then Me.AccX += 1
                Me.Direction = CreatueXDirection.RightDirection
            End If
            If (Keyboard.Keys(KeyCode.Left)) Then
                Me.AccX = -3
                If (Me.HasShoe) Then Me.AccX -= 1
                Me.Direction = CreatueXDirection.LeftDirection
            End If
            If (Keyboard.Keys(KeyCode.D1)) Then Me.CurrentWeapon = Box.BoxContent.Dynamite
            If (Keyboard.Keys(KeyCode.D2)) Then Me.CurrentWeapon = Box.BoxContent.BounceingBomb
        Else
            ' In demo mode AccX is set from outside, and facing simply follows its sign.
            If (Me.AccX > 0) Then
                Me.Direction = CreatueXDirection.RightDirection
            End If
            If (Me.AccX < 0) Then
                Me.Direction = CreatueXDirection.LeftDirection
            End If
        End If
        Me.Unaffected -= 1
        If (Me.Unaffected < 0) Then Me.Unaffected = 0
        ' Kept so that a move the base update cancels against a wall does not count as running.
        XBeforeMove = Me.MapX

        MyBase.UpdateLocation(Info)
        If (Me.IsStanding = False) Then
            ' Frames 7 and 3 are the airborne poses.
            If Me.Direction = CreatueXDirection.LeftDirection Then
                Me.RenderStage = 7
            Else
                Me.RenderStage = 3
            End If
        Else 'if not change the frame animation

            If (Me.AccX <> 0) Then
                ' The walk cycle is driven by position rather than time, stepping every 10 pixels
                ' through frames 2, 0, 2, 1; for example, MapX 57 gives 5 Mod 4 = 1, which is
                ' frame 0, or 4 when facing left.
                Dim Frame As Integer = Me.MapX \ 10 Mod 4
                If Frame = 0 Then Me.RenderStage = 2
                If Frame = 1 Then Me.RenderStage = 0
                If Frame = 2 Then Me.RenderStage = 2
                If Frame = 3 Then Me.RenderStage = 1
                If Direction = CreatueXDirection.LeftDirection Then Me.RenderStage += 4
            Else
                If Direction = CreatueXDirection.LeftDirection Then Me.RenderStage = 6 Else Me.RenderStage = 2
            End If
        End If


        ' The sound is started only if it is not already playing, and stopped as soon as the hero
        ' stops moving on the ground, so it never restarts every frame.
        If XBeforeMove <> Me.MapX And Me.IsStanding Then PlayRunningSound = True
        If PlayRunningSound = True And Not (RunningSound.IsPlaying) Then
            RunningSound.Play()
        Else
            If PlayRunningSound = False And RunningSound.IsPlaying Then
                RunningSound.Stop()
            End If
        End If
    End Sub
    Public Overrides Sub RenderCreature()
        ' While blinking, a rounded countdown value that is even skips the draw; for example, 98
        ' hides the hero and 97 shows it.
        If (Me.Unaffected > 0) Then
            If ((Math.Round(Me.Unaffected) Mod 2) = 0) Then Return
        End If

        MyBase.RenderCreature()
    End Sub

End Class
