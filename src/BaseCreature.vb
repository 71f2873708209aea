' Base game object that moves through a tile map and draws itself from a sprite sheet. MapX/MapY
' mark the centre of the feet in pixels, and tiles are 16 pixels square, so the code divides by 16
' to index the shared GameMap by column and row. Each update moves by AccX/AccY scaled by the
' shared GameTimeDiff. It then stops or bounces at the leading wall, then at the floor or ceiling,
' and applies gravity. RenderCreature draws the frame chosen by RenderStage relative to the shared
' view rectangle. Subclasses that change the size fields must recompute HalfWidth and HalfHeight
' to match.
Imports System.Collections.Generic
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib
Imports AgateLib.Sprites
Imports AgateLib.ApplicationLib
Imports AgateLib.InputLib
Imports System.Windows.Forms
Public Class BaseCreature
    Public CreatureType As CretureTypeEnum
    Public IsRendered As Boolean
    Public IsAffectedByGravity As Boolean

    Public MapX As Single = 50
    Public MapY As Single = 30
    Public AccY As Single = 0
    Public AccX As Single
    ''' <summary>
    ''' Tile types that count as solid for walls, floors and ceilings; subclasses replace the whole
    ''' list rather than adding to it.
    ''' </summary>
    Public StandOnBlocks As  List(Of MapBlockType) = New List(Of MapBlockType)
    Public Direction As CreatueXDirection
    ''' <summary>
    ''' Frame index that is copied into CreatureSprites.CurrentFrameIndex on each draw.
    ''' </summary>
    Public RenderStage As Integer
    Public CreatureWidth As Integer
    Public CreatureHeight As Integer
    Public CreatureSprites As Sprite

    Public CanBounce As Boolean
    Public IsStanding As Boolean
    Public Gravity As Single
    Public MaxGravity As Single

    Public HPEffect As Integer
    Public SteppedInWater As Boolean
    Public SpriteXShift As Integer = 0
    Public SpriteYShift As Integer = 0
    Public CoveredWithWater As Boolean = False

    ''' <summary>
    ''' Cached halves of the size fields, read by UpdateLocation and RenderCreature instead of being
    ''' recomputed.
    ''' </summary>
    Protected HalfWidth As Integer
    Protected HalfHeight As Integer
    Public Sub New()
        Me.IsRendered = True
        Me.StandOnBlocks.Add(MapBlockType.BrickBlock)
        Me.StandOnBlocks.Add(MapBlockType.RocksBlock)
        Me.StandOnBlocks.Add(MapBlockType.GrassBlock)
        Me.StandOnBlocks.Add(MapBlockType.TreeBranches)
        Me.Direction = CreatueXDirection.RightDirection
        RenderStage = 0
        Me.CreatureWidth = 16
        Me.CreatureHeight = 16
        Me.HalfWidth = Me.CreatureWidth \ 2
        Me.HalfHeight = Me.CreatureHeight \ 2
        Me.IsAffectedByGravity = True
        Me.CanBounce = True
        ' While airborne, Gravity is added to AccY per unit of GameTimeDiff, and MaxGravity caps
        ' the fall speed; starting from 0 at a step of 1, AccY reaches 30 after ten updates.
        Me.Gravity = 3
        Me.MaxGravity = 30
    End Sub
    Public Overridable Sub UpdateLocation(ByVal Info As Object)

        ' A creature that is switched off is frozen, with no movement and no gravity.
        If Not Me.IsRendered Then : Return
        End If

        ' Caps the step at 1 so that a long frame gap cannot carry a creature past a 16-pixel
        ' tile. This writes the shared value, so creatures updated later in the same frame also
        ' see the capped step.
        If GameTimeDiff > 1 Then GameTimeDiff = 1
        Dim NewX As Double
        Dim NewY As Double
        ' In water both velocities count at 1/2.5, so AccX 3 moves 1.2 pixels per step. The flag
        ' is cleared here and set again by the water scan below, so the slowdown lasts only while
        ' water stays next to the body.
        If Not Me.SteppedInWater Then
            NewX = MapX + AccX * GameTimeDiff
            NewY = Me.MapY + Me.AccY * GameTimeDiff
        Else
            NewX = Me.MapX + Me.AccX / 2.5 * GameTimeDiff
            NewY = Me.MapY + Me.AccY / 2.5 * GameTimeDiff
            SteppedInWater = False
        End If
        'Find out if support the character and if it does set the boundries
        Dim XBoundry As Integer
        Dim YBoundry As Integer
        Dim HeadBoundry As Integer
        Dim BottomRow As Integer
        Dim TopRow As Integer
        ' Only the leading edge is tested. TopRow to BottomRow spans the tile rows the body covers
        ' at NewY, e.g. NewY 100 with height 32 gives rows 69\16=4 to 99\16=6.
        If Me.AccX < 0 Then
            XBoundry = CInt(NewX - Me.HalfWidth)
            YBoundry = CInt(NewY - 1)
            HeadBoundry = CInt(NewY - Me.CreatureHeight + 1)
            TopRow = HeadBoundry \ 16
            BottomRow = YBoundry \ 16
            XBoundry \= 16
            For ChecklistIndex As Integer = 0 To Me.StandOnBlocks.Count - 1
                For J As Integer = TopRow To BottomRow
                    'create a boundry and make sure thay support afersome adjustment
                    If (Me.StandOnBlocks(ChecklistIndex) = GameMap(XBoundry, J)) Then
                        ' A wall hit cancels the whole horizontal move for this step; with
                        ' bouncing on, AccX reverses at two thirds speed, so -3 becomes 2.
                        NewX = MapX
                        If (Me.CanBounce) Then : Me.AccX = -Me.AccX / 1.5
                        Else : Me.AccX = 0
                        End If
                        ' Leaves both loops at the first solid tile, so the velocity is flipped
                        ' only once.
                        GoTo LeftWallChecked
                    End If
                Next
            Next
LeftWallChecked:
        ElseIf Me.AccX > 0 Then ' this is going right So Support the right side
            ' Mirrors the left case on the right edge; for example, NewX 40 with HalfWidth 9 tests
            ' column 49\16=3.
            XBoundry = CInt(NewX + Me.HalfWidth)
            YBoundry = CInt(NewY - 1)
            HeadBoundry = CInt(NewY - Me.CreatureHeight + 1)
            TopRow = HeadBoundry \ 16
            BottomRow = YBoundry \ 16
            XBoundry \= 16
            For ChecklistIndex As Integer = 0 To Me.StandOnBlocks.Count - 1
                For J As Integer = TopRow To BottomRow
                    'create a boundry and make sure thay support afersome adjustment
                    If (Me.StandOnBlocks(ChecklistIndex) = GameMap(XBoundry, J)) Then
                        NewX = MapX
                        If (Me.CanBounce) Then : Me.AccX = -Me.AccX / 1.5
                        Else : Me.AccX = 0
                        End If
                        GoTo RightWallChecked
                    End If
                Next
            Next
RightWallChecked:

        End If
        ' The floor and ceiling are probed at the old X but the new Y, one pixel beyond the feet
        ' and the head, so tiles that only touch the body still count; for example, NewY 96 gives
        ' BottomY 97, which is row 6.
        Dim LeftX As Integer = CInt(Me.MapX - Me.HalfWidth)
        Dim RigthX As Integer = CInt(Me.MapX + Me.HalfWidth)

        Dim TopY As Integer = CInt(NewY - Me.CreatureHeight - 1)
        Dim BottomY As Integer = CInt(NewY + 1)
        Dim LeftBoundry As Integer = LeftX \ 16
        Dim RigthBoundry As Integer = RigthX \ 16
        Dim TopBoundry As Integer = TopY \ 16
        Dim BottomBoundry As Integer = BottomY \ 16


        ' Within three tiles of any map edge the creature is switched off and its new position is
        ' not committed. GetLength(0) is the column count and GetLength(1) the row count.
        If RigthBoundry >= GameMap.GetLength(0) - 3 Or LeftBoundry < 3 Then
            Me.IsRendered = False
            Return
        End If
        If BottomBoundry >= GameMap.GetLength(1) - 3 Or TopBoundry < 3 Then
            Me.IsRendered = False
            Return
        End If
        If Me.IsAffectedByGravity Then
            Me.CoveredWithWater = False
            ' Water in the row just below the feet or just above the head, in any covered column,
            ' slows the next step. Water in the row beneath that head probe marks the body as
            ' submerged, which Hero uses to drain its air.
            For I As Integer = LeftBoundry To RigthBoundry

                If GameMap(I, BottomBoundry) = MapBlockType.WaterBlock Or GameMap(I, TopBoundry) = MapBlockType.WaterBlock Then
                    Me.SteppedInWater = True
                End If
                If GameMap(I, TopBoundry + 1) = MapBlockType.WaterBlock Then
                    CoveredWithWater = True
                End If
            Next
            ' Falling or at rest, so only the row just below the feet is tested.
            If (Me.AccY >= 0) Then
                ' IsStanding becomes true only on an update that finds a floor with bouncing off,
                ' so it always reflects the latest call.
                Me.IsStanding = False
                Dim Standing As Boolean = False
                Dim HitBlock As Boolean = False
                For CheckListIndex As Integer = 0 To Me.StandOnBlocks.Count - 1
                    For I As Integer = LeftBoundry To RigthBoundry
                        If Me.StandOnBlocks(CheckListIndex) = GameMap(I, BottomBoundry) Then 'hit bottom 
                            HitBlock = True
                            GoTo FloorChecked
                        End If
                    Next
                Next
FloorChecked:
                If (HitBlock = True) Then
                    If (Me.CanBounce) Then
                        If (Me.AccY > 0) Then : Me.AccY = -Me.AccY / 1.5 : End If
                    Else
                        ' Snaps the feet to the top of the floor row; for example, NewY 99.5 gives
                        ' BottomY CInt(100.5)=100, which is row 6, so NewY becomes 96.
                        Me.AccY = 0 : NewY = BottomBoundry * 16 : Me.IsStanding = True
                    End If
                    Standing = True
                End If
                ' Gravity is skipped while the creature is supported, so a resting bouncer with
                ' AccY 0 stays put instead of sinking into the floor.
                If (Standing = False) Then
                    Me.AccY = Me.AccY + Me.Gravity * GameTimeDiff
                    If (Me.AccY > Me.MaxGravity) Then
                        Me.AccY = Me.MaxGravity
                    End If
                End If
            Else
                ' Rising, so only the row just above the head is tested; a hit reverses or stops
                ' the climb, but NewY keeps its computed value.
                Me.IsStanding = False
                Dim ClingToAbove As Boolean = False
                Dim HitBlock As Boolean = False
                For CheckListIndex As Integer = 0 To Me.StandOnBlocks.Count - 1
                    For I As Integer = LeftBoundry To RigthBoundry
                        If Me.StandOnBlocks(CheckListIndex) = GameMap(I, TopBoundry) Then ' need to check top 
                            HitBlock = True
                            GoTo CeilingChecked
                        End If
                    Next
                Next
CeilingChecked:
                If (HitBlock = True) Then
                    If (Me.CanBounce) Then
                        If (Me.AccY < 0) Then : Me.AccY = -Me.AccY / 1.5 : End If
                    Else
                        Me.AccY = 0
                    End If
                    ClingToAbove = True
                End If
                If (ClingToAbove = False) Then
                    Me.AccY = Me.AccY + Me.Gravity * GameTimeDiff
                    If (Me.AccY > Me.MaxGravity) Then Me.AccY = Me.MaxGravity
                End If
            End If
        End If
        ' Position is committed last, after any wall or floor correction to NewX and NewY.
        Me.MapX = CSng(NewX)
        Me.MapY = CSng(NewY)
    End Sub

    Public Overridable Sub RenderCreature()
        If Not Me.IsRendered Then Return
        ' Culling tests only the feet point, so a creature whose feet lie just outside the view is
        ' skipped even if part of its sprite would show.
        If Me.MapX < ViewX1 Or Me.MapX > ViewX2 Or Me.MapY < ViewY1 Or Me.MapY > ViewY2 Then
            Return
        End If
        CreatureSprites.CurrentFrameIndex = Me.RenderStage
        ' Screen position is the map position minus the view origin plus the view offset, with the
        ' sprite's top-left corner half a width left of the feet and a full height above them.
        CreatureSprites.Draw(Me.MapX - ViewX1 + ViewXShift - Me.HalfWidth + Me.SpriteXShift, Me.MapY - ViewY1 + ViewYShift - Me.CreatureHeight + Me.SpriteYShift)
    End Sub


    ''' <summary>
    ''' Treats ObjX/ObjY and MapX/MapY as the centre bottom (feet) of their boxes, as every caller
    ''' passes them. The comparisons are inclusive, so boxes that only touch at an edge count as
    ''' colliding. CInt rounds halves to even.
    ''' </summary>
    Public Function DoesObjectCollideWithCreature(ByVal ObjX As Single, ByVal ObjY As Single, ByVal ObjWidth As Integer, ByVal ObjHeight As Integer) As Boolean

        Dim ObjLeftX As Integer = CInt(ObjX - ObjWidth / 2)
        Dim ObjRightX As Integer = CInt(ObjX + ObjWidth / 2)
        Dim ObjTopY As Integer = CInt(ObjY - ObjHeight)
        Dim ObjBottomY As Integer = CInt(ObjY)

        Dim LeftX As Integer = CInt(MapX - Me.CreatureWidth / 2)
        Dim RigthX As Integer = CInt(MapX + Me.CreatureWidth / 2)
        Dim TopY As Integer = CInt(MapY - Me.CreatureHeight)
        Dim BottomY As Integer = CInt(MapY)
        ' On each axis, the four tests cover either object edge falling inside the creature span,
        ' or either span containing the other. For example, an object spanning 4..20 against a
        ' creature spanning 20..36 shares pixel 20 and collides.
        If (ObjLeftX >= LeftX And ObjLeftX <= RigthX) OrElse (ObjRightX >= LeftX And ObjRightX <= RigthX) OrElse _
            (ObjLeftX >= LeftX And ObjRightX <= RigthX) OrElse (LeftX >= ObjLeftX And RigthX <= ObjRightX) Then
            If (ObjTopY >= TopY And ObjTopY <= BottomY) OrElse (ObjBottomY >= TopY And ObjBottomY <= BottomY) OrElse _
                (ObjTopY >= TopY And ObjBottomY <= BottomY) OrElse (TopY >= ObjTopY And BottomY <= ObjBottomY) Then
                Return True
            End If
        End If
        Return False

    End Function


End Class
