' Monkey enemy that hops at random and drifts sideways only while it is in the air. Each update
' may start a jump and counts down to a re-roll of its side. It then sets horizontal speed and
' sprite stage from that side and from whether it is standing, and passes on to the base update.
' Its randomness comes from the shared GeneralOperations generator.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Public Class MonkeyEnemy
    Inherits BaseCreature
    Private R As System.Random
    ''' <summary>
    ''' Counts update calls down to the next side re-roll; starting at 0 makes the first call choose
    ''' a side at once.
    ''' </summary>
    Private SideCounter As Integer = 0
    Private Side As Integer
    Sub New()
        MyBase.CreatureType = CretureTypeEnum.CreatureType_Monkey
        R = GeneralOperations.RandomNumberGenerator
        MyBase.HPEffect = 2
        MyBase.IsRendered = True
        MyBase.MapX = 50
        MyBase.MapY = 30
        MyBase.AccY = 0
        MyBase.StandOnBlocks = New List(Of Map.MapBlockType)()
        MyBase.StandOnBlocks.Add(Map.MapBlockType.BrickBlock)
        MyBase.StandOnBlocks.Add(Map.MapBlockType.RocksBlock)
        MyBase.StandOnBlocks.Add(Map.MapBlockType.GrassBlock)
        ' Unlike the other walking enemies, the monkey can also land on tree branches.
        MyBase.StandOnBlocks.Add(Map.MapBlockType.TreeBranches)
        MyBase.Direction = CreatueXDirection.RightDirection
        MyBase.RenderStage = 0
        MyBase.CreatureWidth = 25
        MyBase.CreatureHeight = 26
        MyBase.HalfWidth = (MyBase.CreatureWidth \ 2)
        MyBase.HalfHeight = (MyBase.CreatureHeight \ 2)
        MyBase.IsAffectedByGravity = True
        MyBase.CanBounce = False
        MyBase.Gravity = 0.1F
        MyBase.MaxGravity = 10
        CreatureSprites = SpriteList.Item("monkey enemy")
        CreatureSprites.CurrentFrameIndex = 1
        MyBase.SpriteXShift = -4
    End Sub
    Public Overrides Sub UpdateLocation(ByVal Info As Object)
        If MyBase.IsStanding Then
            ' Next(0, 1000) gives 0 to 999, so only 9 rolls in 1000 (991 to 999) start a jump,
            ' about 0.9% per standing update.
            If R.Next(0, 1000) > 990 Then
                MyBase.AccY = -5
            End If
        End If
        SideCounter = SideCounter - 1
        If SideCounter <= 0 Then
            SideCounter = 500
            ' Side becomes 0 (right) or 1 (left), each with five of the ten possible rolls.
            Side = R.Next(0, 10) Mod 2
        End If
        MyBase.AccX = 0
        ' Horizontal speed is given only while airborne, so the monkey moves sideways by jumping
        ' and stays put on the ground.
        If Side = 0 Then
            If Not MyBase.IsStanding Then
                MyBase.AccX = 2.5F
            Else
                MyBase.AccX = 0
            End If
            MyBase.Direction = CreatueXDirection.RightDirection
        End If
        If Side = 1 Then
            If Not MyBase.IsStanding Then
                MyBase.AccX = -2.5F
            Else
                MyBase.AccX = 0
            End If
            MyBase.Direction = CreatueXDirection.LeftDirection
        End If
        ' Stages 0 and 2 are airborne right and left; 1 and 3 are standing right and left.
        If Not MyBase.IsStanding Then
            If MyBase.Direction = CreatueXDirection.LeftDirection Then
                MyBase.RenderStage = 2
            Else
                MyBase.RenderStage = 0
            End If
        Else
            If MyBase.Direction = CreatueXDirection.LeftDirection Then
                MyBase.RenderStage = 3
            Else
                MyBase.RenderStage = 1
            End If
        End If
        MyBase.UpdateLocation(Info)
    End Sub
End Class
