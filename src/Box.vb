' Pickup crate that holds one kind of item, and the item selects its sprite. It keeps BaseCreature
' physics with a slow fall that does not bounce: gravity is 0.1 per step, capped at 10. It rests
' on brick, rock and grass tiles, but not on tree branches, because its constructor replaces the
' inherited list.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.ApplicationLib
Imports AgateLib.InputLib
Imports System.Windows.Forms

Public Class Box
    Inherits BaseCreature

    ''' <summary>
    ''' Hero.CurrentWeapon uses the same enum, so a content value also names the weapon it gives.
    ''' </summary>
    Enum BoxContent
        Empty
        Shoe
        Health
        Dynamite
        BounceingBomb
        Glove
    End Enum
    Public ItemType As BoxContent
    Public Sub New(ByVal ContentType As BoxContent, ByVal X As Integer, ByVal Y As Integer)
        Me.CreatureType = CretureTypeEnum.CreatureType_Box
        Me.ItemType = ContentType
        Me.IsRendered = True
        Me.MapX = X

        Me.MapY = Y
        Me.AccX = 0
        Me.AccY = 0
        Me.RenderStage = 0
        Me.CreatureWidth = 16

        Me.CreatureHeight = 16
        Me.HalfWidth = CreatureWidth \ 2
        Me.HalfHeight = CreatureHeight \ 2
        Me.IsAffectedByGravity = True

        Me.CanBounce = False
        Me.Gravity = 0.1F
        Me.MaxGravity = 10
        Me.StandOnBlocks = New List(Of MapBlockType)
        Me.StandOnBlocks.Add(MapBlockType.BrickBlock)
        Me.StandOnBlocks.Add(MapBlockType.RocksBlock)
        Me.StandOnBlocks.Add(MapBlockType.GrassBlock)

        ' Each content value maps to one sprite sheet by name; this class only ever sets frame 0.
        If ItemType = BoxContent.Dynamite Then CreatureSprites = SpriteList.Item("box-dynamite")
        If ItemType = BoxContent.Empty Then CreatureSprites = SpriteList.Item("box-empty")
        If ItemType = BoxContent.Shoe Then CreatureSprites = SpriteList.Item("box-shoe")
        If ItemType = BoxContent.Health Then CreatureSprites = SpriteList.Item("box-health")
        If ItemType = BoxContent.BounceingBomb Then CreatureSprites = SpriteList.Item("box-bomb")
        If ItemType = BoxContent.Glove Then CreatureSprites = SpriteList.Item("box-glove")
        CreatureSprites.CurrentFrameIndex = 0
    End Sub
End Class
