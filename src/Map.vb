' Holds the level grid of block values and everything built around it: loading the block images,
' generating a random level, drawing the visible part of the grid, and saving and loading levels
' together with their creatures, boxes, wallpaper and music. GameMap, BrickShapes, WaterMotion,
' Wallpaper and the View fields are module-level state shared by all the procedures.
' CreateBrickShapes must run before either render procedure, because both index BrickShapes and
' WaterMotion by block value. CreateRandomMap starts from CreateEmptyMap and then adds rocks,
' grass, ponds, waterfalls and trees in that order, and each stage reads what the earlier ones
' placed. LoadMap fills GameMap and Wallpaper, and RenderMap then draws from them.
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Public Module Map
    ''' <summary>
    ''' Indexed (column, row), one cell per 16-pixel block. CreateEmptyMap and LoadMap replace the
    ''' whole array, and both render procedures clip their loops to its bounds.
    ''' </summary>
    Public GameMap(,) As MapBlockType
    ''' <summary>
    ''' LoadMap sets this to the level's mp3, or to Nothing when the level has none.
    ''' </summary>
    Public MapMusic As Microsoft.DirectX.AudioVideoPlayback.Audio
#Region "Wallpaper"
    ''' <summary>
    ''' Background image state filled by LoadMap. WallpaperWidth and WallpaperHeight hold how far
    ''' the image exceeds the display, and the two ratios turn a view pixel offset into an image
    ''' pixel offset.
    ''' </summary>
    Public Class WallpaperClass
        Public WallpaperImg As Surface
        Public UseWallpaper As Boolean = False
        Public WallpaperWidth As Integer = 0
        Public WallpaperHeight As Integer = 0
        ''' <summary>
        ''' LoadMap caps this at 1. RenderMap multiplies ViewX1 by it to pick the image column shown
        ''' at the screen's left edge.
        ''' </summary>
        Public WallpaperXRatio As Double
        Public WallpaperYRatio As Double
        Public Sub New()

        End Sub
    End Class
    ''' <summary>
    ''' A single shared instance, written by LoadMap and read by RenderMap.
    ''' </summary>
    Public Wallpaper As New WallpaperClass
#End Region
#Region "Block Shapes"
    ''' <summary>
    ''' Each value is written to level files as one byte and is used directly as an index into
    ''' BrickShapes. Values must therefore stay below 256, every value needs a matching BrickShapes
    ''' slot, and renumbering changes how saved levels load.
    ''' </summary>
    Public Enum MapBlockType
        EmptyBlock = 0
        BrickBlock = 1
        GrassBlock = 2
        WaterBlock = 3
        RocksBlock = 4
        Grass = 5
        NotAssigned2 = 6
        leaves = 7
        TreeTrank = 8
        TreeBranches = 9
        NotAssigned4 = 10
        FullTree = 11
        FullTree2 = 12
        BrokenSpaceShip = 13
        Hut = 14
        SpaceShip = 15
    End Enum
    ''' <summary>
    ''' Indexed by MapBlockType value, and a Nothing entry means that block type is never drawn. The
    ''' WaterBlock slot is loaded with no image, and each render call fills it with the current
    ''' water frame.
    ''' </summary>
    Public BrickShapes As New List(Of Surface)
    ''' <summary>
    ''' Sixteen water animation frames, waterblock1 to waterblock16, chosen by the time within the
    ''' current second.
    ''' </summary>
    Public WaterMotion As New List(Of Surface)
    ''' <summary>
    ''' Slots must be added in enum order, because a slot's position equals its block value. That
    ''' gives 16 entries for values 0 to 15, with Nothing for EmptyBlock, WaterBlock and the two
    ''' unassigned values.
    ''' </summary>
    Public Sub CreateBrickShapes()
        BrickShapes.Clear()
        BrickShapes.Add(Nothing)
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\brickblock.bmp"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\grassblock.bmp"))
        BrickShapes.Add(Nothing)
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\rocksblock.bmp"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\Grass.png"))
        BrickShapes.Add(Nothing)
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\leaves.png"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\treetrank.bmp"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\treebranches.png"))
        BrickShapes.Add(Nothing)
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\fulltree.png"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\fulltree2.png"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\brokenspaceship.png"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\hut.png"))
        BrickShapes.Add(New Surface(Application.StartupPath & "\images\spaceship.png"))
        For I = 1 To 16
            WaterMotion.Add(New Surface(Application.StartupPath & "\images\waterblock" & I & ".bmp"))
            ' Alpha 0.75 makes the water partly transparent, so whatever is drawn under it stays
            ' visible.
            WaterMotion(I - 1).Alpha = 0.75
        Next
    End Sub
#End Region
    ''' <summary>
    ''' MapWidth must be at least 21. Pond and tree positions come from Random.Next ranges whose
    ''' upper bounds are MapWidth - 11 and MapWidth - 20, and Random.Next throws when the lower
    ''' bound exceeds the upper.
    ''' </summary>
    Public Sub CreateRandomMap(ByVal MapWidth As Integer, ByVal MapHeight As Integer, ByVal MaxRockLayers As Integer, ByVal MaxAppleTrees As Integer, ByVal MaxWaterPonds As Integer)
        CreateEmptyMap(MapWidth, MapHeight)
        Dim RandomNumber As Random = GeneralOperations.RandomNumberGenerator
        'Rocks
        For Layer = 0 To MaxRockLayers - 1
            ' Each layer pass lays rock along the bottom row. Then, with a 90% chance per column,
            ' it adds at most one rock on top of that column, and only where both neighbours
            ' already have rock at that height. In the first pass no column grows, because a
            ' column's right neighbour has no bottom rock yet when the column is visited. Stacks
            ' therefore reach at most MaxRockLayers - 1 blocks above the bottom row. Columns 1 and
            ' MapWidth - 2 never grow, since columns 0 and MapWidth - 1 never get rock.
            For I = 1 To MapWidth - 2
                GameMap(I, MapHeight - 1) = MapBlockType.RocksBlock
                If RandomNumber.Next(0, 100) < 90 Then
                    ' Scanning upward, the first rock cell with a non-rock cell above it is the
                    ' top of the column's stack. Exit For stops there so only that top can grow,
                    ' and growth overwrites whatever is above, including the brick frame.
                    For J = MapHeight - 1 To 1 Step -1
                        If GameMap(I, J - 1) <> MapBlockType.RocksBlock And GameMap(I, J) = MapBlockType.RocksBlock Then
                            If GameMap(I - 1, J) = MapBlockType.RocksBlock And GameMap(I + 1, J) = MapBlockType.RocksBlock Then
                                GameMap(I, J - 1) = MapBlockType.RocksBlock
                            End If
                            Exit For
                        End If
                    Next
                End If
            Next
        Next
        ' Puts one Grass cell on top of the rock stack in each column, replacing what was there.
        ' Columns with no rock get no grass.
        For I = 0 To MapWidth - 1
            For J = MapHeight - 1 To 1 Step -1
                If GameMap(I, J - 1) <> MapBlockType.RocksBlock And GameMap(I, J) = MapBlockType.RocksBlock Then
                    GameMap(I, J - 1) = MapBlockType.Grass
                    Exit For
                End If
            Next
        Next
        'Water Ponds
        For Water = 0 To MaxWaterPonds - 1
            ' PondWidth is the number of columns the pond spans, 3 to 9.
            Dim PondWidth As Integer = RandomNumber.Next(3, 10)
            ' PondX falls in 10 to MapWidth - 12, so even a 9-wide pond ends by column MapWidth -
            ' 4.
            Dim PondX As Integer = RandomNumber.Next(10, MapWidth - 1 - 10)
            Dim FoundAblock As Boolean
            Dim PondY As Integer
            ' Digs down from the top row across the pond's columns, clearing every cell it passes,
            ' including the brick frame and grass. It stops at the first row where every pond
            ' column was rock. That row is cleared too and becomes PondY, the first water row. If
            ' no such row exists, PondY ends as MapHeight - 1 and the whole columns are emptied.
            For J = 0 To MapHeight - 1
                FoundAblock = True
                PondY = J
                For I = 0 To PondWidth - 1
                    If GameMap(PondX + I, J) <> MapBlockType.RocksBlock Then
                        FoundAblock = False
                    End If
                    GameMap(PondX + I, J) = MapBlockType.EmptyBlock
                Next
                If FoundAblock Then
                    Exit For
                End If
            Next
            ' Fills one row with water, moves down a row, then narrows the pond. The left edge
            ' moves right by 0 to PondWidth - 1, and the new width is a random value below what
            ' remains. Example: width 6 with a shift of 2 leaves 4, then Next(0, 4) may give 3 for
            ' the next row. A width under 2 ends this pond, and the water overwrites the rock
            ' below the dug hole.
            Do
                ' Reaching the bottom row leaves the whole pond loop through Exit For, so no
                ' further ponds are made and the bottom row never receives water.
                If PondY = MapHeight - 1 Then
                    Exit For
                End If
                For I = 0 To PondWidth - 1
                    GameMap(PondX + I, PondY) = MapBlockType.WaterBlock
                Next
                PondY += 1
                Dim SeparateWidth As Integer = RandomNumber.Next(0, PondWidth)
                PondX += SeparateWidth
                PondWidth -= SeparateWidth
                PondWidth = RandomNumber.Next(0, PondWidth)
                If PondWidth < 2 Then
                    Exit Do
                End If
            Loop
        Next
        'Left water waterfalls
        Dim Found As Boolean
        Dim WaterAt As Integer
        Dim RocksAbove As Boolean
        ' Repeats until a full left-to-right scan changes nothing. A column qualifies when its
        ' lowest water, searched from the bottom row up to row 3, has rock on its left at that row
        ' and the row above. The left column above the water level is then cleared and given water
        ' wherever this column has water. Each change turns the rock at (I - 1, WaterAt - 1) into
        ' water or empty, and nothing turns cells back into rock, so the loop ends.
        Do
            Found = False
            For I = 3 To MapWidth - 4
                WaterAt = -1
                For Jj = MapHeight - 1 To 3 Step -1
                    If GameMap(I, Jj) = MapBlockType.WaterBlock Then
                        WaterAt = Jj
                        Exit For
                    End If
                Next
                If WaterAt <> -1 Then
                    RocksAbove = GameMap(I - 1, WaterAt) = MapBlockType.RocksBlock And GameMap(I - 1, WaterAt - 1) = MapBlockType.RocksBlock
                    If RocksAbove Then
                        Found = True
                        For Jj = WaterAt - 1 To 0 Step -1
                            If GameMap(I, Jj) = MapBlockType.WaterBlock Then
                                GameMap(I - 1, Jj) = MapBlockType.WaterBlock
                            Else
                                GameMap(I - 1, Jj) = MapBlockType.EmptyBlock
                            End If
                        Next
                        ' Jumping to the label ends this pass after one change. Because Found is
                        ' True, the scan then restarts from column 3 on the updated grid.
                        GoTo LeftWaterFallsSuccess
                    End If
                End If
            Next
LeftWaterFallsSuccess:
        Loop While Found
        'Right water waterfalls
        Do
            Found = False
            For I = MapWidth - 4 To 3 Step -1
                WaterAt = -1
                For Jj = MapHeight - 1 To 3 Step -1
                    If GameMap(I, Jj) = MapBlockType.WaterBlock Then
                        WaterAt = Jj
                        Exit For
                    End If
                Next
                If WaterAt <> -1 Then
                    RocksAbove = GameMap(I + 1, WaterAt) = MapBlockType.RocksBlock And GameMap(I + 1, WaterAt - 1) = MapBlockType.RocksBlock
                    If RocksAbove Then
                        Found = True
                        For Jj = WaterAt - 1 To 0 Step -1
                            If GameMap(I, Jj) = MapBlockType.WaterBlock Then
                                GameMap(I + 1, Jj) = MapBlockType.WaterBlock
                            Else
                                GameMap(I + 1, Jj) = MapBlockType.EmptyBlock
                            End If
                        Next
                        GoTo RightWaterFallsSuccess
                    End If
                End If
            Next
RightWaterFallsSuccess:
        Loop While Found

        ' Each tree retries with a new random column and type until it finds a spot. Type 0 places
        ' FullTree at the topmost row J where the cells at columns TreeX + 3 and TreeX + 4, ten
        ' rows down, are both rock. Type 1 places FullTree2 where the rock pair is at TreeX + 16
        ' and TreeX + 17, nineteen rows down. Only the single anchor cell is set in the grid, and
        ' RenderMap draws the whole image from that cell's position.
        For Trees = 0 To MaxAppleTrees - 1
            Dim TreeX As Integer
            Dim TreeType As Integer
            Do
                ' TreeX stays at or below MapWidth - 21, which keeps TreeX + 17 inside the grid.
                ' The two tree types are equally likely.
                TreeX = RandomNumber.Next(0, MapWidth - 20)
                TreeType = RandomNumber.Next(0, 100) Mod 2
                If TreeType = 0 Then
                    For J = 0 To MapHeight - 11
                        Dim Rock1 As Boolean = GameMap(TreeX + 3, J + 10) = MapBlockType.RocksBlock And GameMap(TreeX + 4, J + 10) = MapBlockType.RocksBlock
                        If Rock1 Then
                            GameMap(TreeX, J) = MapBlockType.FullTree
                            Exit Do
                        End If
                    Next
                Else
                    For J = 0 To MapHeight - 20
                        Dim Rock1 As Boolean = GameMap(TreeX + 16, J + 19) = MapBlockType.RocksBlock And GameMap(TreeX + 17, J + 19) = MapBlockType.RocksBlock
                        If Rock1 Then
                            GameMap(TreeX, J) = MapBlockType.FullTree2
                            Exit Do
                        End If
                    Next
                End If
            Loop
        Next
    End Sub
#Region "View Map"
    ''' <summary>
    ''' Pixel bounds of the visible area. Each render call recomputes them, and they stay public
    ''' afterwards.
    ''' </summary>
    Public ViewX1, ViewX2, ViewY1, ViewY2 As Integer
    ''' <summary>
    ''' Offset that centres the map on screen when it is narrower or shorter than the display, and 0
    ''' otherwise.
    ''' </summary>
    Public ViewXShift, ViewYShift As Integer
    ''' <summary>
    ''' Draws the wallpaper if there is one, then every block whose BrickShapes entry is not
    ''' Nothing. Passing False blanks the water slot so that RenderWaterInMap can draw water
    ''' separately afterwards; RenderWaterInMap puts the frame back.
    ''' </summary>
    Public Sub RenderMap(ByVal RenderWater As Boolean)
        'animate
        Dim FrameNumber = (Environment.TickCount And Integer.MaxValue) Mod 1000
        ' Scales the time to 0 to 15 and rounds it to a whole index, choosing one of the 16
        ' frames. Examples: 500 ms gives 7.5, which rounds to 8; 999 ms gives 14.985, which rounds
        ' to 15.
        FrameNumber = FrameNumber / 1000.0 * 15
        BrickShapes(MapBlockType.WaterBlock) = WaterMotion(FrameNumber)
        ' With False the slot becomes Nothing, so the visibility test below skips water cells.
        If Not RenderWater Then
            BrickShapes(MapBlockType.WaterBlock) = Nothing
        End If
        ' The view is EyeX minus and plus MidDisplayX, padded by one block on each side. If it
        ' fits, there is no shift; if it runs off the left, it is pinned at 0; if it runs off the
        ' right, it is pinned to the map's right edge. A map narrower than MyDisplayWidth is shown
        ' whole and centred. Example: a 480-pixel map on a 640-pixel display gives a shift of 80.
        ViewX1 = EyeX - MidDisplayX - 16
        ViewX2 = EyeX + MidDisplayX + 16
        If ViewX1 >= 0 And ViewX2 <= MapActualWidth Then
            ViewXShift = 0
        ElseIf ViewX1 < 0 Then
            ViewX1 = 0
            ViewX2 = MyDisplayWidth
            If ViewX2 > MapActualWidth Then
                ViewX2 = MapActualWidth
                ViewXShift = (MyDisplayWidth - MapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        ElseIf ViewX2 > MapActualWidth Then
            ViewX2 = MapActualWidth
            ViewX1 = MapActualWidth - MyDisplayWidth
            If ViewX1 < 0 Then
                ViewX1 = 0
                ViewXShift = (MyDisplayWidth - MapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        End If

        ' The same clamping vertically, using MyDisplayHeight and MapActualHeight.
        ViewY1 = EyeY - MidDisplayY - 16
        ViewY2 = EyeY + MidDisplayY + 16
        If ViewY1 >= 0 And ViewY2 <= MapActualHeight Then
            ViewYShift = 0
        ElseIf ViewY1 < 0 Then
            ViewY1 = 0
            ViewY2 = MyDisplayHeight
            If ViewY2 > MapActualHeight Then
                ViewY2 = MapActualHeight
                ViewYShift = (MyDisplayHeight - MapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        ElseIf ViewY2 > MapActualHeight Then
            ViewY2 = MapActualHeight
            ViewY1 = MapActualHeight - MyDisplayHeight
            If ViewY1 < 0 Then
                ViewY1 = 0
                ViewYShift = (MyDisplayHeight - MapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        End If


        ' MapX1 is the first block column the view touches and MapX2 the last whole one; both are
        ' clipped to the grid below.
        Dim MapX1 As Integer = ViewX1 \ 16
        Dim MapX2 As Integer = ViewX2 \ 16 - 1
        Dim MapY1 As Integer = ViewY1 \ 16
        Dim MapY2 As Integer = ViewY2 \ 16 - 1
        ' StartX + (I - MapX1) * 16 - 16 simplifies to I * 16 - ViewX1, the block's map pixel
        ' minus the view's left edge. Example: ViewX1 = 100 gives MapX1 = 6 and StartX = 12, so
        ' column 6 is drawn at x = -4, partly off screen.
        Dim StartX As Integer = 16 - ViewX1 Mod 16
        Dim StartY As Integer = 16 - ViewY1 Mod 16
        If MapX2 >= GameMap.GetLength(0) Then
            MapX2 = GameMap.GetLength(0) - 1
        End If
        If MapY2 >= GameMap.GetLength(1) Then
            MapY2 = GameMap.GetLength(1) - 1
        End If
        If Wallpaper.UseWallpaper Then
            'Draw the wallpaper in the correct place
            Dim WallX As Integer = ViewX1 * Wallpaper.WallpaperXRatio
            Dim WallY As Integer = ViewY1 * Wallpaper.WallpaperYRatio
            ' The source rectangle is one display in size, taken from the image at (WallX, WallY).
            Dim OriginalRect As New Rectangle(WallX, WallY, MyDisplayWidth, MyDisplayHeight)

            'since the World coordinates can contain fractional component, the drawing method will take fractional component
            'into consideration because they lie between 0 and 1, so it is better to translate it to integers.
            Wallpaper.WallpaperImg.Draw(0, 0, OriginalRect, 0, 0)
            With BrickShapes
                ' The loops start 8 columns left of and 10 rows above the view, so large images
                ' such as trees still draw their visible parts when anchored off screen. Negative
                ' indexes are skipped, and OrElse runs that test before GameMap is indexed.
                For I = MapX1 - 8 To MapX2
                    For J = MapY1 - 10 To MapY2
                        ' In this branch a failing block draw is reported in a message box, and
                        ' drawing continues with the next block.
                        Try
                            Dim BlockVisible As Boolean
                            If I < 0 OrElse J < 0 OrElse .Item(GameMap(I, J)) Is Nothing Then
                                BlockVisible = False
                            Else
                                BlockVisible = True
                            End If
                            If BlockVisible Then
                                .Item(GameMap(I, J)).Draw(StartX + ViewXShift + (I - MapX1) * 16 - 16, StartY + ViewYShift + (J - MapY1) * 16 - 16)
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Next
                Next
            End With
        Else
            'This segment of code is executed if there is no wallpaper
            With BrickShapes
                ' The same block pass as the wallpaper branch, without the per-block error
                ' handling.
                For I = MapX1 - 8 To MapX2
                    For J = MapY1 - 10 To MapY2
                        Dim BlockVisible As Boolean
                        If I < 0 OrElse J < 0 OrElse .Item(GameMap(I, J)) Is Nothing Then
                            BlockVisible = False
                        Else
                            BlockVisible = True
                        End If
                        If BlockVisible Then
                            .Item(GameMap(I, J)).Draw(StartX + ViewXShift + (I - MapX1) * 16 - 16, StartY + ViewYShift + (J - MapY1) * 16 - 16)
                        End If
                    Next
                Next
            End With
        End If
    End Sub
    ''' <summary>
    ''' Draws only water blocks, using the same view clamping as RenderMap so each block lands on
    ''' the same pixels. It always puts the current water frame back into BrickShapes, undoing
    ''' RenderMap(False). A change to either view computation must be matched in the other.
    ''' </summary>
    Public Sub RenderWaterInMap()
        'animate
        Dim FrameNumber = (Environment.TickCount And Integer.MaxValue) Mod 1000
        FrameNumber = FrameNumber / 1000.0 * 15
        BrickShapes(MapBlockType.WaterBlock) = WaterMotion(FrameNumber)
        ViewX1 = EyeX - MidDisplayX - 16
        ViewX2 = EyeX + MidDisplayX + 16
        If ViewX1 >= 0 And ViewX2 <= MapActualWidth Then
            ViewXShift = 0
        ElseIf ViewX1 < 0 Then
            ViewX1 = 0
            ViewX2 = MyDisplayWidth
            If ViewX2 > MapActualWidth Then
                ViewX2 = MapActualWidth
                ViewXShift = (MyDisplayWidth - MapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        ElseIf ViewX2 > MapActualWidth Then
            ViewX2 = MapActualWidth
            ViewX1 = MapActualWidth - MyDisplayWidth
            If ViewX1 < 0 Then
                ViewX1 = 0
                ViewXShift = (MyDisplayWidth - MapActualWidth) / 2
            Else
                ViewXShift = 0
            End If
        End If

        ViewY1 = EyeY - MidDisplayY - 16
        ViewY2 = EyeY + MidDisplayY + 16
        If ViewY1 >= 0 And ViewY2 <= MapActualHeight Then
            ViewYShift = 0
        ElseIf ViewY1 < 0 Then
            ViewY1 = 0
            ViewY2 = MyDisplayHeight
            If ViewY2 > MapActualHeight Then
                ViewY2 = MapActualHeight
                ViewYShift = (MyDisplayHeight - MapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        ElseIf ViewY2 > MapActualHeight Then
            ViewY2 = MapActualHeight
            ViewY1 = MapActualHeight - MyDisplayHeight
            If ViewY1 < 0 Then
                ViewY1 = 0
                ViewYShift = (MyDisplayHeight - MapActualHeight) / 2
            Else
                ViewYShift = 0
            End If
        End If


        Dim MapX1 As Integer = ViewX1 \ 16
        Dim MapX2 As Integer = ViewX2 \ 16 - 1
        Dim MapY1 As Integer = ViewY1 \ 16
        Dim MapY2 As Integer = ViewY2 \ 16 - 1
        Dim StartX As Integer = 16 - ViewX1 Mod 16
        Dim StartY As Integer = 16 - ViewY1 Mod 16
        If MapX2 >= GameMap.GetLength(0) Then
            MapX2 = GameMap.GetLength(0) - 1
        End If
        If MapY2 >= GameMap.GetLength(1) Then
            MapY2 = GameMap.GetLength(1) - 1
        End If

        With BrickShapes
            For I = MapX1 - 8 To MapX2
                For J = MapY1 - 10 To MapY2
                    Dim BlockVisible As Boolean
                    ' Selects cells by block value rather than by BrickShapes entry, so every
                    ' other block type is skipped here.
                    If I < 0 OrElse J < 0 OrElse GameMap(I, J) <> MapBlockType.WaterBlock Then
                        BlockVisible = False
                    Else
                        BlockVisible = True
                    End If
                    If BlockVisible Then
                        .Item(GameMap(I, J)).Draw(StartX + ViewXShift + (I - MapX1) * 16 - 16, StartY + ViewYShift + (J - MapY1) * 16 - 16)
                    End If
                Next
            Next
        End With
    End Sub
#End Region
    ''' <summary>
    ''' Allocates a MapWidth by MapHeight grid of empty cells and adds a one-block brick frame inset
    ''' three blocks from each edge, on rows 3 and MapHeight - 4 and columns 3 and MapWidth - 4.
    ''' Both sizes must be at least 4 for those indexes to exist.
    ''' </summary>
    Public Sub CreateEmptyMap(ByVal MapWidth As Integer, ByVal MapHeight As Integer)
        'MapWidth and MapHeight represent actual width and height in blocks
        'TO ACCESS BLOCK USE: GameMap(x)(Y) NOT GameMap(Y)(X)
        ReDim GameMap(MapWidth - 1, MapHeight - 1)
        For I = 0 To MapWidth - 1
            For J = 0 To MapHeight - 1
                GameMap(I, J) = MapBlockType.EmptyBlock
            Next
        Next
        For I = 0 To MapWidth - 1
            GameMap(I, 3) = MapBlockType.BrickBlock
            GameMap(I, MapHeight - 4) = MapBlockType.BrickBlock
        Next
        For I = 0 To MapHeight - 1
            GameMap(3, I) = MapBlockType.BrickBlock
            GameMap(MapWidth - 4, I) = MapBlockType.BrickBlock
        Next
    End Sub

#Region "Save & Load Map"
    ''' <summary>
    ''' Writes the level in the layout LoadMap reads. The order is width and height, the grid at one
    ''' byte per block, the hero's start position, then a one-byte enemy count with each enemy's
    ''' type code, optional text and position. Last come a one-byte box count and each box's item
    ''' type and position. Every two-byte number is stored low byte first. A failure is shown in a
    ''' message box and leaves a partly written file.
    ''' </summary>
    Public Sub SaveMap(ByVal FileName As String, ByVal MainChar As BaseCreature, ByVal EnemyList As List(Of BaseCreature), ByVal BoxList As List(Of Box))
        Try
            Using MapFile As System.IO.FileStream = System.IO.File.Create(FileName)
            ' Width 300 is written as 44, 1. Sizes and coordinates must be 0 to 65535 and counts 0
            ' to 255, because converting a larger or negative value to Byte throws
            ' OverflowException; Using closes the file and the Catch below shows the error.
            MapFile.WriteByte(GameMap.GetLength(0) Mod 256)
            MapFile.WriteByte(GameMap.GetLength(0) \ 256)
            MapFile.WriteByte(GameMap.GetLength(1) Mod 256)
            MapFile.WriteByte(GameMap.GetLength(1) \ 256)
            ' Row by row: all of row 0 from left to right, then row 1, matching the read loop in
            ' LoadMap.
            For J = 0 To GameMap.GetLength(1) - 1
                For I = 0 To GameMap.GetLength(0) - 1
                    MapFile.WriteByte(GameMap(I, J))
                Next
            Next
            'Starting Point
            MapFile.WriteByte(MainChar.MapX Mod 256)
            MapFile.WriteByte(MainChar.MapX \ 256)
            MapFile.WriteByte(MainChar.MapY Mod 256)
            MapFile.WriteByte(MainChar.MapY \ 256)
            'Enemies
            MapFile.WriteByte(EnemyList.Count)
            For Each AnEnemy In EnemyList
                ' Type codes 0 to 8 tell LoadMap which class to create. Info, OnOffButton, Gate
                ' and Action also store one string, written as a two-byte byte count followed by
                ' its windows-1256 bytes, between the type code and the position.
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_StupidEnemy Then MapFile.WriteByte(0)
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_PresistantEnemy Then MapFile.WriteByte(1)
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_Monkey Then MapFile.WriteByte(2)
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_Smoke Then MapFile.WriteByte(3)
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_Info Then
                    MapFile.WriteByte(4)
                    Dim MyInfo As Info = AnEnemy
                    Dim MsgBytes() As Byte = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(MyInfo.Message)
                    MapFile.WriteByte(MsgBytes.Length Mod 256)
                    MapFile.WriteByte(MsgBytes.Length \ 256)
                    MapFile.Write(MsgBytes, 0, MsgBytes.Length)
                End If
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_SpiderEnemy Then MapFile.WriteByte(5)
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_OnOffButton Then
                    MapFile.WriteByte(6)
                    Dim MyOnOff As OnOffButton = AnEnemy
                    Dim MsgBytes() As Byte = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(MyOnOff.ObjectToAffact)
                    MapFile.WriteByte(MsgBytes.Length Mod 256)
                    MapFile.WriteByte(MsgBytes.Length \ 256)
                    MapFile.Write(MsgBytes, 0, MsgBytes.Length)
                End If
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_Gate Then
                    MapFile.WriteByte(7)
                    Dim MyGate As Gate = AnEnemy
                    Dim MsgBytes() As Byte = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(MyGate.ObjectName)
                    MapFile.WriteByte(MsgBytes.Length Mod 256)
                    MapFile.WriteByte(MsgBytes.Length \ 256)
                    MapFile.Write(MsgBytes, 0, MsgBytes.Length)
                End If
                If AnEnemy.CreatureType = CretureTypeEnum.CreatureType_Action Then
                    MapFile.WriteByte(8)
                    Dim MyAction As Action = AnEnemy
                    Dim MsgBytes() As Byte = System.Text.Encoding.GetEncoding("windows-1256").GetBytes(MyAction.ActionType)
                    MapFile.WriteByte(MsgBytes.Length Mod 256)
                    MapFile.WriteByte(MsgBytes.Length \ 256)
                    MapFile.Write(MsgBytes, 0, MsgBytes.Length)
                End If
                MapFile.WriteByte(AnEnemy.MapX Mod 256)
                MapFile.WriteByte(AnEnemy.MapX \ 256)
                MapFile.WriteByte(AnEnemy.MapY Mod 256)
                MapFile.WriteByte(AnEnemy.MapY \ 256)
            Next
            'Boxes
            MapFile.WriteByte(BoxList.Count)
            For Each ABox In BoxList
                MapFile.WriteByte(ABox.ItemType)
                MapFile.WriteByte(ABox.MapX Mod 256)
                MapFile.WriteByte(ABox.MapX \ 256)
                MapFile.WriteByte(ABox.MapY Mod 256)
                MapFile.WriteByte(ABox.MapY \ 256)
            Next
            MapFile.Close()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads a file written by SaveMap. Missing objects passed by reference are created first. The
    ''' enemy and box lists are cleared and refilled, and the hero's position is set in place.
    ''' GameMap is replaced only after all records are read, so an earlier failure keeps the old
    ''' grid but may leave the lists partly filled. It then looks beside the file for a .jpg
    ''' wallpaper and an .mp3 with the same base name.
    ''' </summary>
    Public Sub LoadMap(ByVal FileName As String, ByRef UserCharacter As BaseCreature, ByRef EnemyList As List(Of BaseCreature), ByRef BoxList As List(Of Box))
        Try
            If UserCharacter Is Nothing Then
                UserCharacter = New Hero
            End If
            If EnemyList Is Nothing Then
                EnemyList = New List(Of BaseCreature)
            End If
            If BoxList Is Nothing Then
                BoxList = New List(Of Box)
            End If
            UserCharacter.IsRendered = True
            Using MapFile As System.IO.FileStream = System.IO.File.Open(FileName, IO.FileMode.Open)
            ' The operands are evaluated left to right, so the first byte read is the low byte,
            ' matching SaveMap.
            Dim MapWidth As Integer = MapFile.ReadByte + MapFile.ReadByte * 256
            Dim MapHeight As Integer = MapFile.ReadByte + MapFile.ReadByte * 256
            Dim NewMap(MapWidth - 1, MapHeight - 1) As MapBlockType
            For J = 0 To NewMap.GetLength(1) - 1
                For I = 0 To NewMap.GetLength(0) - 1
                    NewMap(I, J) = MapFile.ReadByte
                Next
            Next
            'Startingg position
            UserCharacter.MapX = MapFile.ReadByte + MapFile.ReadByte * 256
            UserCharacter.MapY = MapFile.ReadByte + MapFile.ReadByte * 256
            'Enemies
            Dim EnemyCount As Integer = MapFile.ReadByte
            EnemyList.Clear()
            For I = 0 To EnemyCount - 1
                Dim EnemyType As Integer = MapFile.ReadByte
                Dim TempEnemy As BaseCreature = Nothing
                ' These type codes must match SaveMap's. A code above 8 leaves TempEnemy as
                ' Nothing, so setting its position throws and the Catch shows the error.
                If EnemyType = 0 Then TempEnemy = New StupidEnemy
                If EnemyType = 1 Then TempEnemy = New PresistantEnemy
                If EnemyType = 2 Then TempEnemy = New MonkeyEnemy
                If EnemyType = 3 Then TempEnemy = New Smoke
                If EnemyType = 4 Then
                    TempEnemy = New Info
                    'Message
                    Dim MsgLength As Long = MapFile.ReadByte + MapFile.ReadByte * 256
                    ' A stored length of 0 gives MsgStr(-1), an empty array, and no text bytes are
                    ' read.
                    Dim MsgStr(MsgLength - 1) As Byte
                    MapFile.Read(MsgStr, 0, MsgStr.Length)
                    Dim MyInfo As Info = TempEnemy
                    MyInfo.Message = System.Text.Encoding.GetEncoding("windows-1256").GetString(MsgStr)
                End If
                If EnemyType = 5 Then TempEnemy = New SpiderEnemy
                If EnemyType = 6 Then
                    TempEnemy = New OnOffButton
                    'Message
                    Dim MsgLength As Long = MapFile.ReadByte + MapFile.ReadByte * 256
                    Dim MsgStr(MsgLength - 1) As Byte
                    MapFile.Read(MsgStr, 0, MsgStr.Length)
                    Dim MyOnOff As OnOffButton = TempEnemy
                    MyOnOff.ObjectToAffact = System.Text.Encoding.GetEncoding("windows-1256").GetString(MsgStr)
                End If
                If EnemyType = 7 Then
                    TempEnemy = New Gate
                    'Name
                    Dim MsgLength As Long = MapFile.ReadByte + MapFile.ReadByte * 256
                    Dim MsgStr(MsgLength - 1) As Byte
                    MapFile.Read(MsgStr, 0, MsgStr.Length)
                    Dim MyGate As Gate = TempEnemy
                    MyGate.ObjectName = System.Text.Encoding.GetEncoding("windows-1256").GetString(MsgStr)
                End If
                If EnemyType = 8 Then
                    TempEnemy = New Action
                    'Name
                    Dim MsgLength As Long = MapFile.ReadByte + MapFile.ReadByte * 256
                    Dim MsgStr(MsgLength - 1) As Byte
                    MapFile.Read(MsgStr, 0, MsgStr.Length)
                    Dim MyAction As Action = TempEnemy
                    MyAction.ActionType = System.Text.Encoding.GetEncoding("windows-1256").GetString(MsgStr)
                End If
                TempEnemy.MapX = MapFile.ReadByte + MapFile.ReadByte * 256
                TempEnemy.MapY = MapFile.ReadByte + MapFile.ReadByte * 256
                EnemyList.Add(TempEnemy)
            Next

            Dim BoxCount As Integer = MapFile.ReadByte
            BoxList.Clear()
            For I = 0 To BoxCount - 1
                Dim ItemType As Integer = MapFile.ReadByte
                Dim ItemMapX As Integer = MapFile.ReadByte + MapFile.ReadByte * 256
                Dim ItemMapY As Integer = MapFile.ReadByte + MapFile.ReadByte * 256
                Dim ABox As New Box(ItemType, ItemMapX, ItemMapY)
                BoxList.Add(ABox)
            Next
            MapFile.Close()
            ' Only here does the new grid become current.
            GameMap = NewMap
            'Laod Wallpaper
            If IO.File.Exists(IO.Path.GetDirectoryName(FileName) & "\" & IO.Path.GetFileNameWithoutExtension(FileName) & ".jpg") Then
                Wallpaper.WallpaperImg = New Surface(IO.Path.GetDirectoryName(FileName) & "\" & IO.Path.GetFileNameWithoutExtension(FileName) & ".jpg")
                ' A wallpaper narrower or lower than the display is stretched to the display size.
                ' That makes WallpaperWidth 0 and the ratio 0, so the wallpaper stays still, and the
                ' checks below then set WallpaperWidth to the full image width.
                If Wallpaper.WallpaperImg.DisplayWidth < MyDisplayWidth Or Wallpaper.WallpaperImg.DisplayHeight < MyDisplayHeight Then
                    Wallpaper.WallpaperImg.DisplaySize = New Size(MyDisplayWidth, MyDisplayHeight)
                End If
                Wallpaper.WallpaperWidth = Wallpaper.WallpaperImg.DisplayWidth - MyDisplayWidth
                Wallpaper.WallpaperHeight = Wallpaper.WallpaperImg.DisplayHeight - MyDisplayHeight
                Wallpaper.UseWallpaper = True
                'Calculate Wallpaper ratio
                Dim RMapWidth As Double = NewMap.GetLength(0) * 16
                Dim RMapHeight As Double = NewMap.GetLength(1) * 16
                'It is wallpaper-widht\map-actual-width and wallpaper-height\map-actual-height
                'Because if for example we are on the first block (16,16)(0 based) and the wallpaper width is 512 pixels
                'then the actual width of the map is 15*16=240 then if the wallapper is counting from the left, so if we
                'want to draw the correct wallpaper portion we will multiply 240*512/240 and we want to draw the entire wallapper -because
                'only the first 240 pixels are on screen then multipy. Multiply the number of pixels to draw by the (wallpaper width \ map actual width)
                'and the result will be a number of pixels from left max point which is equal to 512.
                Wallpaper.WallpaperXRatio = Wallpaper.WallpaperWidth / RMapWidth     'Wallapper X/World X
                Wallpaper.WallpaperYRatio = Wallpaper.WallpaperHeight / RMapHeight
                ' Capping at 1 keeps the wallpaper from moving faster than the blocks, which would
                ' otherwise happen when the spare width exceeds the map's pixel width.
                If Wallpaper.WallpaperXRatio > 1 Then
                    Wallpaper.WallpaperXRatio = 1
                End If
                If Wallpaper.WallpaperYRatio > 1 Then
                    Wallpaper.WallpaperYRatio = 1
                End If
                If Wallpaper.WallpaperXRatio = 0 Then
                    Wallpaper.WallpaperWidth = Wallpaper.WallpaperImg.DisplayWidth
                End If
                If Wallpaper.WallpaperYRatio = 0 Then
                    Wallpaper.WallpaperHeight = Wallpaper.WallpaperImg.DisplayHeight
                End If

            Else
                Wallpaper.UseWallpaper = False
            End If
            'Load Music
            Dim MusicFile As String = IO.Path.GetDirectoryName(FileName) & "\" & IO.Path.GetFileNameWithoutExtension(FileName) & ".mp3"
            If IO.File.Exists(MusicFile) Then
                ' Playback starts at once. On the AudioVideoPlayback scale, Volume runs from
                ' -10000 to 0, so 0 is full volume.
                MapMusic = New Microsoft.DirectX.AudioVideoPlayback.Audio(MusicFile)
                MapMusic.Volume = 0
                MapMusic.Play()
            Else
                MapMusic = Nothing
            End If
            End Using
        Catch ex As Exception
            ' Any error, including a missing file, is only shown in a message box, and the caller
            ' gets no other signal.
            MsgBox(ex.Message)
        End Try

    End Sub
#End Region

End Module
