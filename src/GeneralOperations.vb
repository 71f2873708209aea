' Holds the game's shared state and runs its three frame loops: a welcome screen with a
' self-playing demo and a map picker, the play loop, and a tile and creature map editor. The state
' covers display size, the camera or cursor point EyeX/EyeY, frame timing, the hero and the
' creature, box and weapon lists. The setup helpers start AgateLib, open the window, load sprites
' into SpriteList by name and load the sound buffers, and report failure by returning False
' instead of throwing. Init2DDisplay has to run before any loop, because the welcome screen and
' the editor dispose Setup on exit. The sounds have to be loaded before RenderingSub, which plays
' them. Each loop turns elapsed milliseconds into GameTimeDiff and hands the hero and lists to Map
' when loading or saving.
Imports AgateLib.DisplayLib
Imports AgateLib
Imports AgateLib.InputLib
Imports AgateLib.Sprites


Public Module GeneralOperations
    ''' <summary>
    ''' Created by Init2DDisplay and disposed when the welcome screen returns on Escape or 1, and
    ''' when the editor quits on Escape.
    ''' </summary>
    Dim Setup As AgateSetup
    ''' <summary>
    ''' Default size, replaced by InitGameWindow with the requested width and height; the welcome
    ''' layout and the clamp on visible size read it.
    ''' </summary>
    Public MyDisplayWidth As Integer = 1024
    Public MyDisplayHeight As Integer = 768
    ''' <summary>
    ''' Camera or cursor point in map pixels: in play it follows the hero; in the demo it sits at
    ''' the map's horizontal centre and 160 px above the hero; in the editor it is a tile cursor
    ''' kept to multiples of 16 and clamped to the map.
    ''' </summary>
    Public EyeX As Integer = 0
    Public EyeY As Integer = 0
    Public GameWindow As DisplayWindow
    ''' <summary>
    ''' Map size in pixels (tile counts times 16), recomputed when each loop starts and after the
    ''' editor loads a map.
    ''' </summary>
    Public MapActualWidth As Integer
    Public MapActualHeight As Integer
    ''' <summary>
    ''' Half the configured display size, recomputed when each loop starts.
    ''' </summary>
    Public MidDisplayX As Integer
    Public MidDisplayY As Integer
    ''' <summary>
    ''' Tick counts of the previous and the current frame; every loop copies GameTime2 into
    ''' GameTime1 after EndFrame so the next difference covers exactly one frame.
    ''' </summary>
    Dim GameTime1 As Long
    Dim GameTime2 As Long
    ''' <summary>
    ''' Frame length in units of 20 ms, e.g. a 50 ms frame gives 2.5 and a 20 ms frame gives 1.0.
    ''' </summary>
    Public GameTimeDiff As Single
    ''' <summary>
    ''' Filled by LoadAllSoundsToMemory; RenderingSub calls Play on several of them, so they must be
    ''' loaded before it runs.
    ''' </summary>
    Dim HurtSound As AgateLib.AudioLib.SoundBuffer
    Dim FoundShoeSound As AgateLib.AudioLib.SoundBuffer
    Dim OpenBoxSound As AgateLib.AudioLib.SoundBuffer
    Dim HealthSound As AgateLib.AudioLib.SoundBuffer
    Dim DynamiteSound As AgateLib.AudioLib.SoundBuffer
    Dim DynamiteExplodeSound As AgateLib.AudioLib.SoundBuffer
    Dim BombsSound As AgateLib.AudioLib.SoundBuffer
    Dim GloveSound As AgateLib.AudioLib.SoundBuffer
    Dim OnOffSound As AgateLib.AudioLib.SoundBuffer
    Dim GateSound As AgateLib.AudioLib.SoundBuffer

    ''' <summary>
    ''' VB Collection keyed by names such as "hero" and "box-dynamite"; LoadAllSprites clears it
    ''' before adding so a second call does not hit duplicate keys.
    ''' </summary>
    Public SpriteList As New Collection
    ''' <summary>
    ''' One shared generator, used by the demo's movement and the title colour.
    ''' </summary>
    Public RandomNumberGenerator As New Random
    ''' <summary>
    ''' Replaced at the start of each welcome pass and before a chosen map is played; RenderingSub
    ''' and RenderingMapSub create any that are still Nothing.
    ''' </summary>
    Public UserCharacter As Hero
    Public EnemyList As List(Of BaseCreature)
    Public BoxList As List(Of Box)
    ''' <summary>
    ''' Thrown dynamite and bombs; entries are pruned during drawing once they stop being rendered.
    ''' </summary>
    Public DynamiteAndBombList As List(Of BaseCreature)


    ''' <summary>
    ''' Returns "End" (Escape) or "1" (key 1), or Nothing once the game window is closed. The outer
    ''' Do rebuilds the demo after each played map until then.
    ''' </summary>
    Public Function RenderWelcomeScreen() As String
        ' Each pass resets the hero, the lists and the timers, loads opening.map in demo mode and
        ' runs the frame loop. Playing a chosen map ends with Exit While, so control comes back
        ' here and the demo is rebuilt from scratch.
        Do
            Dim FontSurf As New FontSurface("Times", 30, FontStyle.Bold)
            Dim Alpha As Double = 0
            Dim Alpha2 As Double = 0
            Dim MX As Double
            Dim MDX As Double = 1
            Dim Controls As Integer
            Dim MDY As Double = 1
            Dim SmallFontSurf As New FontSurface("Times", 10, FontStyle.Bold)
            Dim MapID As Integer
            GameTime2 = Environment.TickCount

            UserCharacter = New Hero
            EnemyList = New List(Of BaseCreature)
            BoxList = New List(Of Box)
            DynamiteAndBombList = New List(Of BaseCreature)
            EyeX = 0
            ' Demo mode with Unaffected at 0 lets the hero run on its own while the loop below
            ' steers it.
            UserCharacter.IsInDemoMode = True
            UserCharacter.Unaffected = 0
            GameTime1 = Environment.TickCount
            GameTime2 = GameTime1
            GameTimeDiff = 0


            ' LoadMap receives the freshly created hero and lists, so nothing left over from a
            ' previous pass is reused.
            Map.LoadMap(Application.StartupPath & "\opening.map", UserCharacter, EnemyList, BoxList)

            ' Starting target is half the map width in pixels, e.g. 50 tiles give 800 px and a
            ' target of 400.
            Dim DemoTargetX As Integer = Map.GameMap.GetLength(0) * 16 / 2


            ' A map narrower than the display is embedded in a larger array. Delta is the spare
            ' display width in tiles plus 20, e.g. display 1024 and a 40-tile map give
            ' (1024-640)\16+20 = 44. VB array bounds are upper bounds, so TempMap is 85 tiles wide
            ' (1360 px) and 45 rows taller than the map.
            If (Map.GameMap.GetLength(0) * 16 < MyDisplayWidth) Then
                Dim Delta As Integer = (MyDisplayWidth - Map.GameMap.GetLength(0) * 16) \ 16 + 20
                Dim NewWidth As Integer = Map.GameMap.GetLength(0)
                Dim NewHeight As Integer = Map.GameMap.GetLength(1)
                Dim TempMap(NewWidth + Delta, NewHeight + Delta) As Map.MapBlockType
                ' Y runs upward over the bottom 30 rows, and each step overwrites the Grass placed
                ' by the step before. The result is 30 rows of GrassBlock with one Grass row above
                ' them, so the padded height must reach at least 31 rows for Y-1 to stay in range.
                For X = 0 To TempMap.GetLength(0) - 1
                    For Y = TempMap.GetLength(1) - 1 To TempMap.GetLength(1) - 30 Step -1
                        TempMap(X, Y - 1) = Map.MapBlockType.Grass
                        TempMap(X, Y) = Map.MapBlockType.GrassBlock
                    Next
                Next

                ' The 9 leftmost columns become GrassBlock and the 9 rightmost become RocksBlock
                ' over the full height.
                For X = 0 To 8
                    For Y = TempMap.GetLength(1) - 1 To 0 Step -1
                        TempMap(X, Y) = Map.MapBlockType.GrassBlock
                        TempMap(TempMap.GetLength(0) - 1 - X, Y) = Map.MapBlockType.RocksBlock
                    Next
                Next


                ' The original tiles are copied last, offset by Delta\2 on both axes (22 tiles for
                ' Delta 44), so they win wherever they overlap the padding.
                For X = 0 To Map.GameMap.GetLength(0) - 1
                    For Y = 0 To Map.GameMap.GetLength(1) - 1
                        TempMap(X + Delta \ 2, Y + Delta \ 2) = Map.GameMap(X, Y)
                    Next
                Next
                ' From here on every size below is derived from the padded map.
                Map.GameMap = TempMap

            End If

            Dim DisplayWidth As Integer = MyDisplayWidth
            Dim DisplayHeight As Integer = MyDisplayHeight

            ' Pixel sizes come from tile counts times 16; the local display size is then clamped
            ' so it never exceeds the map.
            MapActualWidth = Map.GameMap.GetLength(0) * 16
            MapActualHeight = Map.GameMap.GetLength(1) * 16
            MidDisplayX = MyDisplayWidth / 2
            MidDisplayY = MyDisplayHeight / 2

            If (MapActualWidth < DisplayWidth) Then
                DisplayWidth = MapActualWidth
            End If
            If (MapActualHeight < DisplayHeight) Then
                DisplayHeight = MapActualHeight
            End If

            ' Only file names (not paths) ending in ".map" under the maps folder are kept,
            ' compared case-sensitively; the list index becomes MapID, and the same name is joined
            ' back to the folder when the map is loaded.
            Dim Maps As New List(Of String)
            For Each F In IO.Directory.GetFiles(Application.StartupPath & "\maps")
                If (F.EndsWith(".map") = True) Then
                    Maps.Add(IO.Path.GetFileName(F))
                End If
            Next

            ' -1 means no selection; the first frame sets it to 0 when at least one map was found,
            ' and the play keys below ignore input while it stays -1.
            MapID = -1

            While (GameWindow.IsClosed = False)

                GameTime2 = Environment.TickCount
                ' Same frame factor as in the other loops; the first frame measures the time spent
                ' loading since GameTime1 was reset.
                GameTimeDiff = (GameTime2 - GameTime1) / 20
                Display.BeginFrame()
                Display.Clear(255, 51, 153, 204)

                ' The hero moves with no target; enemies get the hero as their target and only
                ' update while IsRendered.
                UserCharacter.UpdateLocation(Nothing)

                For Each C In EnemyList
                    If (C.IsRendered = True) Then
                        C.UpdateLocation(UserCharacter)
                    End If

                Next

                ' Demo AI: the hero accelerates at 1.2 toward DemoTargetX. Within 10 px it picks a
                ' new target in 112..911, because Next(0, 800) excludes 800.
                If (UserCharacter.MapX < DemoTargetX) Then UserCharacter.AccX = 1.2
                If (UserCharacter.MapX > DemoTargetX) Then UserCharacter.AccX = -1.2
                If (Math.Abs(UserCharacter.MapX - DemoTargetX) < 10) Then DemoTargetX = RandomNumberGenerator.Next(0, 800) + 112

                ' Next(0, 1000) > 990 accepts 991 to 999, so a standing hero jumps on about 9
                ' frames in 1000.
                If (UserCharacter.IsStanding = True AndAlso RandomNumberGenerator.Next(0, 1000) > 990) Then
                    UserCharacter.AccY = -3.5
                End If

                ' Horizontal view stays fixed on the map centre, e.g. 85 tiles give EyeX 680,
                ' while the view follows the hero vertically.
                EyeX = Map.GameMap.GetLength(0) * 16 \ 2
                EyeY = UserCharacter.MapY - 160

                ' Draw order: map, hero, enemies, boxes and weapons, then water last so it covers
                ' whatever is submerged.
                Map.RenderMap(False)
                UserCharacter.RenderCreature()
                For Each C In EnemyList

                    C.RenderCreature()
                Next

                For Each B In BoxList
                    B.RenderCreature()
                Next

                ' Runs backwards so that RemoveAt does not shift entries that have not been
                ' visited yet.
                For X = DynamiteAndBombList.Count - 1 To 0 Step -1
                    If (DynamiteAndBombList(X).IsRendered) Then
                        DynamiteAndBombList(X).RenderCreature()
                    Else
                        DynamiteAndBombList.RemoveAt(X)
                    End If
                Next

                Map.RenderWaterInMap()

                ' Starting the music again whenever it has stopped keeps it looping for the whole
                ' demo.
                If (Map.MapMusic Is Nothing = False AndAlso Map.MapMusic.Playing = False) Then Map.MapMusic.Play()

                ' The red channel is 100 + Alpha. Alpha moves by 0, 1 or 2 times the frame factor
                ' each frame and turns back once it passes 155 or drops below 5, so the title
                ' pulses between dark and bright red.
                FontSurf.Color = Geometry.Color.FromArgb(255, 100 + Alpha, 0, 0)

                FontSurf.DrawText(MyDisplayWidth \ 3, 10, "Advanture")

                Alpha = Alpha + MDX * GameTimeDiff * RandomNumberGenerator.Next(0, 3)
                ' Alpha2 follows the same bouncing rule between 5 and 250.
                Alpha2 = Alpha2 + MDY * GameTimeDiff * RandomNumberGenerator.Next(0, 3)
                If (Alpha > 155) Then MDX = -1
                If (Alpha < 5) Then MDX = 1
                If (Alpha2 > 250) Then MDY = -1
                If (Alpha2 < 5) Then MDY = 1

                ' Left edge of the help panel, 380 px left of centre, e.g. 132 on a 1024 display;
                ' the map list panel starts 370 px further right.
                MX = MyDisplayWidth / 2 - 380

                Display.FillRect(MX, 100, 300, 210, Geometry.Color.FromArgb(128, 0, 0, 0))

                SmallFontSurf.Color = Geometry.Color.White

                ' Controls counts text rows, each 20 px below y 110; the doubled increment leaves
                ' one blank row before the player controls.
                Controls = 0
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Press [1] to start an advanture")
                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Press [2] or [enter] to select a map to play")
                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Press [ESC] to exit")
                Controls += 1
                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Player controls")
                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Use arrow keys to move your character")
                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Use [1] to select dynamite as a weapon")
                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Use [2] to select bouncing bombs as a weapon")

                Controls += 1
                SmallFontSurf.DrawText(MX + 10, Controls * 20 + 110, "Use [space] use the weapon")
                Controls += 1

                Display.FillRect(MX + 370, 100, 400, 450, Geometry.Color.FromArgb(128, 0, 0, 0))

                Controls = 0
                ' Rows 0 and 1 hold the header and a blank line, so map names start at row 2; the
                ' highlight below uses MapID + 2 for the same reason.
                SmallFontSurf.DrawText(MX + 380, Controls * 20 + 110, "Available Maps:")
                Controls += 1
                Controls += 1
                For Each M In Maps
                    SmallFontSurf.DrawText(MX + 380, Controls * 20 + 110, M)
                    Controls += 1
                Next

                If (Maps.Count <> 0) Then
                    If (MapID = -1) Then MapID = 0
                    ' Mod binds tighter than +, so the red value is 100 + ((TickCount/10) Mod 155)
                    ' and pulses over time, e.g. TickCount 12345 gives 100 + 149.5.
                    Display.DrawRect(MX + 370 + 5, 20 * (MapID + 2) + 110 + 2, 380, 15, Geometry.Color.FromArgb(100 + Environment.TickCount / 10 Mod 155, 0, 0))

                    ' Clearing the key flag makes one press move the selection by one row; the
                    ' index is kept within 0 to Count-1.
                    If (Keyboard.Keys(KeyCode.Up) = True) Then
                        Keyboard.Keys(KeyCode.Up) = False
                        MapID = MapID - 1
                        If (MapID < 0) Then MapID = 0
                    End If

                    If (Keyboard.Keys(KeyCode.Down) = True) Then
                        Keyboard.Keys(KeyCode.Down) = False
                        MapID = MapID + 1
                        If (MapID >= Maps.Count) Then MapID = MapID - 1
                    End If
                End If

                Display.EndFrame()
                ' Core.KeepAlive lets AgateLib handle pending window events between frames.
                Core.KeepAlive()
                GameTime1 = GameTime2
                ' Escape and 1 dispose Setup before returning, so the caller must not draw again
                ' with this setup afterwards.
                If (Keyboard.Keys(KeyCode.Escape) = True) Then
                    Setup.Dispose()
                    Return "End"
                End If

                If (Keyboard.Keys(KeyCode.D1) = True) Then
                    Setup.Dispose()
                    Return "1"
                End If

                ' Parenthesised so that either 2 or Enter works, but only when a map is selected.
                ' The chosen map is loaded into fresh objects and played; whatever RenderingSub
                ' returns, the music is stopped and the outer loop rebuilds the demo.
                If (Keyboard.Keys(KeyCode.D2) = True Or Keyboard.Keys(KeyCode.Enter) = True) And MapID <> -1 Then
                    UserCharacter = New Hero
                    EnemyList = New List(Of BaseCreature)
                    BoxList = New List(Of Box)
                    Map.LoadMap(Application.StartupPath & "\maps\" & Maps.Item(MapID), UserCharacter, EnemyList, BoxList)
                    Dim X As String = RenderingSub()
                    If (X = "ESC") Then
                    ElseIf (X = "DEAD") Then

                    End If
                    If (Map.MapMusic Is Nothing = False) Then
                        If (Map.MapMusic.Playing = True) Then Map.MapMusic.Stop()
                    End If
                    Exit While
                End If

            End While
        Loop Until GameWindow.IsClosed

    End Function
    ''' <summary>
    ''' Loads every sprite sheet with its frame width and height under a lookup name; names such as
    ''' "presistant enemy" must be matched exactly by the code that looks them up. Any failure
    ''' returns False, and the sprites added before it stay in the list.
    ''' </summary>
    Public Function LoadAllSprites() As Boolean
        Try
            SpriteList.Clear()
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\boxdynamite.png", 16, 16), "box-dynamite")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\boxempty.png", 16, 16), "box-empty")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\boxshoe.png", 16, 16), "box-shoe")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\boxhealth.png", 16, 16), "box-health")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\boxglove.png", 16, 16), "box-glove")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\boxbomb.png", 16, 16), "box-bomb")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\hero.png", 22, 32), "hero")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\bombignited.png", 16, 16), "bomb-ignited")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\dynamiteignited.png", 16, 16), "dynamite-ignited")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\e2.png", 25, 32), "presistant enemy")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\e1.png", 25, 32), "stupid enemy")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\monkey.png", 33, 26), "monkey enemy")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\smoke.png", 16, 16), "smoke")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\info.png", 16, 16), "info")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\spider.png", 40, 34), "spider")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\onoffbutton.png", 27, 15), "on-off-button")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\gate.png", 64, 64), "gate")
            SpriteList.Add(New Sprite(Application.StartupPath & "\images\action.png", 16, 16), "action")

            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Initialises every AgateLib subsystem and keeps the setup in the module field; it returns
    ''' False only when the user cancels the setup, while other errors are not caught here.
    ''' </summary>
    Public Function Init2DDisplay() As Boolean
        Setup = New AgateSetup
        Setup.InitializeAll()
        If (Setup.WasCanceled) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Stores the size first, then opens a windowed or full-screen window of that size and hides
    ''' the mouse; any exception yields False, with the new size already stored.
    ''' </summary>
    Public Function InitGameWindow(ByVal FullScreen As Boolean, ByVal W As Integer, ByVal H As Integer) As Boolean
        Try
            MyDisplayWidth = W
            MyDisplayHeight = H
            If (FullScreen = False) Then
                GameWindow = DisplayWindow.CreateWindowed("Geek fight", MyDisplayWidth, MyDisplayHeight)
            End If
            If (FullScreen = True) Then
                GameWindow = DisplayWindow.CreateFullScreen("Geek fight", MyDisplayWidth, MyDisplayHeight)
            End If

            Mouse.Hide()

            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Loads ten WAV files from the audio folder; if one fails, the method returns False, the
    ''' earlier buffers stay loaded and the later ones stay Nothing.
    ''' </summary>
    Public Function LoadAllSoundsToMemory() As Boolean
        Try
            HurtSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\hurt.wav")
            FoundShoeSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\niceshoe.wav")
            OpenBoxSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\openbox.wav")
            HealthSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\health.wav")

            DynamiteSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\dynamite.wav")
            DynamiteExplodeSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\dynamiteexplode.wav")
            BombsSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\bombs.wav")

            GloveSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\glove.wav")
            OnOffSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\onoffbutton.wav")
            GateSound = New AgateLib.AudioLib.SoundBuffer(Application.StartupPath & "\audio\gateopenclose.wav")

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one level until it ends. It returns "DEAD" when the hero's HP reaches 0, "ESC" on
    ''' Escape, the ActionType of an Action the hero touches, or Nothing when the window closes.
    ''' Each frame it updates movement, resolves contacts, draws, then reads the keys for throwing
    ''' weapons.
    ''' </summary>
    Public Function RenderingSub() As String
        Dim DisplayWidth As Integer
        Dim DisplayHeight As Integer
        Dim SpaceBarPressed As Boolean = False '' this variable to avoid firing continuously

        ''' check for parameters before starting
        If (UserCharacter Is Nothing) Then
            ' Missing lists are created empty so the loop can run on a map loaded without them.
            UserCharacter = New Hero
        End If

        If (EnemyList Is Nothing) Then
            EnemyList = New List(Of BaseCreature)
        End If

        If (DynamiteAndBombList Is Nothing) Then
            DynamiteAndBombList = New List(Of BaseCreature)
        End If


        If (BoxList Is Nothing) Then
            BoxList = New List(Of Box)
        End If
        ''' ************************************************

        EyeX = 0
        ' Resetting both times makes the first frame's factor cover only the time since this
        ' point.
        GameTime1 = Environment.TickCount
        GameTime2 = GameTime1
        GameTimeDiff = 0

        DisplayWidth = MyDisplayWidth
        DisplayHeight = MyDisplayHeight

        MapActualWidth = Map.GameMap.GetLength(0) * 16
        MapActualHeight = Map.GameMap.GetLength(1) * 16
        MidDisplayX = MyDisplayWidth / 2
        MidDisplayY = MyDisplayHeight / 2

        If (MapActualWidth < DisplayWidth) Then
            DisplayWidth = MapActualWidth
        End If
        If (MapActualHeight < DisplayHeight) Then
            DisplayHeight = MapActualHeight
        End If

        ' Holds the music position from the previous frame; an unchanged position is taken as the
        ' end of the track.
        Dim LastMusicTime As Double = 0

        While (GameWindow.IsClosed = False)

            GameTime2 = Environment.TickCount
            GameTimeDiff = (GameTime2 - GameTime1) / 20
            Display.BeginFrame()
            Display.Clear(255, 51, 153, 204)

            ' Update order: hero first, then rendered enemies, boxes and weapons, all targeting
            ' the hero's new position.
            UserCharacter.UpdateLocation(Nothing)
            For Each C In EnemyList
                If (C.IsRendered = True) Then
                    C.UpdateLocation(UserCharacter)
                End If


            Next
            For Each B In BoxList
                If (B.IsRendered = True) Then
                    B.UpdateLocation(UserCharacter)
                End If

            Next
            For Each B In DynamiteAndBombList
                If (B.IsRendered = True) Then
                    B.UpdateLocation(UserCharacter)
                End If

            Next

            ' The camera follows the hero after movement, so contacts and drawing in this frame
            ' use the new position.
            EyeX = UserCharacter.MapX
            EyeY = UserCharacter.MapY

            '''''' handle collision between user and creatures

            For Each C In EnemyList
                ' Info, Action, Gate and OnOffButton creatures get their own handling; any other
                ' type can only hurt the hero.
                If (C.CreatureType = CretureTypeEnum.CreatureType_Info) Then
                    Dim TempInfo As Info
                    TempInfo = C
                    If (UserCharacter.DoesObjectCollideWithCreature(C.MapX, C.MapY, C.CreatureWidth, C.CreatureHeight) = True) Then
                        ' MsgTimer -1 means the hero was not touching the sign on the previous
                        ' frame, so the timer starts only on the first frame of contact; leaving
                        ' the sign hides the message and resets the timer.
                        If (TempInfo.MsgTimer = -1) Then
                            TempInfo.RenderMsg = True
                            TempInfo.MsgTimer = Environment.TickCount
                        End If
                    Else
                        TempInfo.RenderMsg = False
                        TempInfo.MsgTimer = -1
                    End If


                ElseIf (C.CreatureType = CretureTypeEnum.CreatureType_Action) Then
                    Dim TempAction As Action
                    TempAction = C
                    ' EndFrame is called before returning so that the frame begun above is closed;
                    ' the caller receives the action's text as this method's result.
                    TempAction.RenderMsg = False
                    If (UserCharacter.DoesObjectCollideWithCreature(C.MapX, C.MapY, C.CreatureWidth, C.CreatureHeight) = True) Then
                        Display.EndFrame()
                        Return TempAction.ActionType
                    End If

                ElseIf (C.CreatureType = CretureTypeEnum.CreatureType_Gate) Then
                    Dim TempGate As Gate
                    TempGate = C
                    If (UserCharacter.DoesObjectCollideWithCreature(C.MapX, C.MapY, C.CreatureWidth, C.CreatureHeight) = True) Then
                        ' A closed gate puts the hero back on the side it came from, at half the
                        ' summed widths from the gate's MapX, e.g. gate width 64 and hero width 22
                        ' give 43, so a gate at 500 puts the hero at 457 or 543.
                        If (TempGate.Closed = True) Then
                            If (UserCharacter.MapX < TempGate.MapX) Then
                                UserCharacter.MapX = TempGate.MapX - (TempGate.CreatureWidth + UserCharacter.CreatureWidth) \ 2
                            Else
                                UserCharacter.MapX = TempGate.MapX + (TempGate.CreatureWidth + UserCharacter.CreatureWidth) \ 2
                            End If

                        End If
                    End If

                    ' The same push applies to every other non-gate creature, including signs and
                    ' buttons, and their AccX is zeroed so they do not walk back into the gate.
                    For Each C2 In EnemyList
                        If (C2.CreatureType <> CretureTypeEnum.CreatureType_Gate) Then
                            If (C2.DoesObjectCollideWithCreature(C.MapX, C.MapY, C.CreatureWidth, C.CreatureHeight) = True) Then
                                If (TempGate.Closed = True) Then
                                    If (C2.MapX < TempGate.MapX) Then
                                        C2.MapX = TempGate.MapX - (TempGate.CreatureWidth + C2.CreatureWidth) \ 2
                                        C2.AccX = 0
                                    Else
                                        C2.MapX = TempGate.MapX + (TempGate.CreatureWidth + C2.CreatureWidth) \ 2
                                        C2.AccX = 0
                                    End If

                                End If
                            End If


                        End If


                    Next

                ElseIf (C.CreatureType = CretureTypeEnum.CreatureType_OnOffButton) Then
                    Dim TempButton As OnOffButton
                    TempButton = C
                    If (UserCharacter.DoesObjectCollideWithCreature(C.MapX, C.MapY, C.CreatureWidth, C.CreatureHeight) = True) Then

                        ' LastTimeCollide makes the button toggle only on the first frame of
                        ' contact, so standing on it does not flip it every frame. Every gate
                        ' whose ObjectName equals ObjectToAffact is set to the opposite of
                        ' OnState, so several gates can share one button.
                        If (TempButton.LastTimeCollide = False) Then
                            TempButton.LastTimeCollide = True
                            TempButton.OnState = Not TempButton.OnState
                            OnOffSound.Play()
                            For Each C2 In EnemyList
                                If (C2.CreatureType = CretureTypeEnum.CreatureType_Gate) Then
                                    Dim TempGate As Gate = C2
                                    If (TempGate.ObjectName = TempButton.ObjectToAffact) Then
                                        TempGate.Closed = Not TempButton.OnState
                                        GateSound.Volume = 0.5
                                        GateSound.Play()
                                    End If
                                End If

                            Next
                        End If


                    Else
                        TempButton.LastTimeCollide = False

                    End If

                Else
                    ' A hit needs Unaffected at 0 and a positive HPEffect; setting Unaffected to
                    ' 100 blocks further hits while it stays nonzero. HP is floored at 0, e.g. 25
                    ' HP against HPEffect 30 ends at 0 and returns "DEAD".
                    If (UserCharacter.Unaffected = 0 AndAlso UserCharacter.DoesObjectCollideWithCreature(C.MapX, C.MapY, C.CreatureWidth, C.CreatureHeight) = True AndAlso C.HPEffect > 0) Then
                        UserCharacter.Unaffected = 100
                        UserCharacter.CurrentHP = UserCharacter.CurrentHP - C.HPEffect
                        If (UserCharacter.CurrentHP < 0) Then UserCharacter.CurrentHP = 0
                        HurtSound.Play()
                        If (UserCharacter.CurrentHP = 0) Then
                            Display.EndFrame()
                            Return "DEAD"
                        End If
                    End If
                End If
            Next


            ' Under water with no air left, AirCounter grows by 1000 and the hurt sound plays;
            ' this branch leaves CurrentHP unchanged and returns "DEAD" only when it is already at
            ' or below 0.
            If (UserCharacter.CoveredWithWater = True) Then
                If (UserCharacter.Air <= 0) Then
                    UserCharacter.AirCounter += 1000
                    HurtSound.Play()
                    If (UserCharacter.CurrentHP <= 0) Then
                        Display.EndFrame()
                        Return "DEAD"
                    End If
                End If
            End If

            ' DBs is typed Object, so Exploded, MapX and the size members are resolved late at run
            ' time. Resetting Exploded makes each blast take effect on a single frame.
            For Each DBs As Object In DynamiteAndBombList
                If (DBs.Exploded) Then
                    DBs.Exploded = False
                    DynamiteExplodeSound.Play()

                    ' And (not AndAlso) evaluates the collision test even when the hero cannot be
                    ' hurt; a blast costs 10 HP with the same floor at 0 and death check as enemy
                    ' contact.
                    If (UserCharacter.DoesObjectCollideWithCreature(DBs.MapX, DBs.MapY, DBs.CreatureWidth, DBs.CreatureHeight) = True And UserCharacter.Unaffected = 0) Then
                        UserCharacter.Unaffected = 100
                        UserCharacter.CurrentHP = UserCharacter.CurrentHP - 10
                        If (UserCharacter.CurrentHP < 0) Then UserCharacter.CurrentHP = 0
                        HurtSound.Play()
                        If (UserCharacter.CurrentHP = 0) Then
                            Display.EndFrame()
                            Return "DEAD"
                        End If
                    End If

                    ' Runs backwards because hits are removed in place; rendered creatures caught
                    ' in the blast are removed, except smoke, whatever their type.
                    For X = EnemyList.Count - 1 To 0 Step -1
                        Dim TempC As BaseCreature = EnemyList(X)
                        If (TempC.IsRendered = True AndAlso TempC.CreatureType <> CretureTypeEnum.CreatureType_Smoke) Then
                            If (TempC.DoesObjectCollideWithCreature(DBs.MapX, DBs.MapY, DBs.CreatureWidth, DBs.CreatureHeight) = True) Then
                                TempC.IsRendered = False
                                EnemyList.RemoveAt(X)
                            End If
                        End If
                    Next

                End If

            Next

            For Each B In BoxList
                ' Only a rendered box touching the hero counts, and every branch hides the box, so
                ' each box is collected once while staying in BoxList.
                If (B.IsRendered = True AndAlso UserCharacter.DoesObjectCollideWithCreature(B.MapX, B.MapY, B.CreatureWidth, B.CreatureHeight) = True) Then
                    If (B.ItemType = Box.BoxContent.Empty) Then
                        B.IsRendered = False
                        OpenBoxSound.Play()
                    End If

                    If (B.ItemType = Box.BoxContent.Shoe) Then
                        UserCharacter.HasShoe = True
                        B.IsRendered = False
                        FoundShoeSound.Play()
                    End If

                    If (B.ItemType = Box.BoxContent.Health) Then
                        ' Health adds 10 capped at MaxHP, e.g. 95 of 100 becomes 100.
                        UserCharacter.CurrentHP += 10
                        If (UserCharacter.CurrentHP > UserCharacter.MaxHP) Then UserCharacter.CurrentHP = UserCharacter.MaxHP
                        B.IsRendered = False
                        HealthSound.Play()
                    End If

                    If (B.ItemType = Box.BoxContent.Glove) Then
                        ' The glove lets the hero stand on tree branches; the Contains check keeps
                        ' a second glove from adding the block type twice.
                        If (UserCharacter.StandOnBlocks.Contains(Map.MapBlockType.TreeBranches) = False) Then
                            UserCharacter.StandOnBlocks.Add(Map.MapBlockType.TreeBranches)
                            UserCharacter.HasGlove = True
                        End If

                        B.IsRendered = False
                        GloveSound.Play()

                    End If
                    If (B.ItemType = Box.BoxContent.Dynamite) Then
                        ' Each dynamite or bomb box adds three of that weapon.
                        UserCharacter.DynamiteCount += 3
                        B.IsRendered = False
                        DynamiteSound.Play()

                    End If
                    If (B.ItemType = Box.BoxContent.BounceingBomb) Then
                        UserCharacter.BouncingBombCount += 3
                        B.IsRendered = False
                        BombsSound.Play()

                    End If
                End If

            Next

            ' Enemies and boxes are drawn before the hero, weapons after it, then the status
            ' display, and water last.
            Map.RenderMap(False)

            For Each C In EnemyList
                C.RenderCreature()
            Next

            For Each B In BoxList
                B.RenderCreature()
            Next

            UserCharacter.RenderCreature()

            For X = DynamiteAndBombList.Count - 1 To 0 Step -1
                If (DynamiteAndBombList(X).IsRendered) Then
                    DynamiteAndBombList(X).RenderCreature()
                Else
                    DynamiteAndBombList.RemoveAt(X)
                End If
            Next

            Status.RenderStatus(UserCharacter)
            Map.RenderWaterInMap()

            If (Map.MapMusic Is Nothing = False) Then
                ' An unchanged position since the last frame is treated as the end of the track,
                ' so the music seeks back to 0 and plays again.
                If (Map.MapMusic.CurrentPosition = LastMusicTime) Then
                    Map.MapMusic.SeekCurrentPosition(0, Microsoft.DirectX.AudioVideoPlayback.SeekPositionFlags.AbsolutePositioning)
                    Map.MapMusic.Play()
                Else
                    LastMusicTime = Map.MapMusic.CurrentPosition
                End If
            End If

            Display.EndFrame()
            Core.KeepAlive()
            GameTime1 = GameTime2
            ' The Escape flag is cleared so that the welcome screen, which also exits on Escape,
            ' does not quit as soon as control returns to it.
            If (Keyboard.Keys(KeyCode.Escape) = True) Then
                Keyboard.Keys(KeyCode.Escape) = False
                Return "ESC"
            End If


            If (Keyboard.Keys(KeyCode.Space) = True) Then
                ' The throw speed is the hero's AccX; when the hero stands still it is 3, or 4
                ' with the shoe, in the facing direction. It is scaled by 1.2 with vertical speed
                ' -3, e.g. standing, facing left, with the shoe gives -4.8.
                Dim D As Single = UserCharacter.AccX
                If (D = 0) Then
                    If (UserCharacter.Direction = CreatueXDirection.LeftDirection) Then
                        D = -3
                        If (UserCharacter.HasShoe = True) Then D = -4
                    Else
                        D = 3
                        If (UserCharacter.HasShoe = True) Then D = 4
                    End If
                End If
                ' SpaceBarPressed limits throws to one per press and is reset only on a frame when
                ' Space is up; it is set only when a weapon was actually thrown, while the key
                ' flag is cleared in any case.
                If (SpaceBarPressed = False) Then
                    Keyboard.Keys(KeyCode.Space) = False
                    If (UserCharacter.CurrentWeapon = Box.BoxContent.Dynamite) Then
                        If (UserCharacter.DynamiteCount > 0) Then
                            UserCharacter.DynamiteCount -= 1
                            Dim Dynamite As New IgnitedDynamite(UserCharacter.MapX, UserCharacter.MapY - 16, D * 1.2, -3)

                            DynamiteAndBombList.Add(Dynamite)
                            SpaceBarPressed = True
                        End If
                    ElseIf (UserCharacter.CurrentWeapon = Box.BoxContent.BounceingBomb) Then
                        If (UserCharacter.BouncingBombCount > 0) Then
                            UserCharacter.BouncingBombCount -= 1
                            Dim Bomb As New IgnitedBouncingBomb(UserCharacter.MapX, UserCharacter.MapY - 16, D * 1.2, -3)
                            DynamiteAndBombList.Add(Bomb)
                            SpaceBarPressed = True
                        End If
                    End If
                End If
            Else
                SpaceBarPressed = False
            End If

        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Map editor loop. A cursor moves in whole tiles, keys paint tiles or place creatures and
    ''' boxes at the cursor, and Q/W save and load through Map. It leaves only when the window
    ''' closes, or ends the whole application on Escape.
    ''' </summary>
    Public Sub RenderingMapSub()
        Dim Alpha As Long = 0

        Dim LastButton As Integer = 0

        If (BoxList Is Nothing) Then
            BoxList = New List(Of Box)
        End If

        ' Cursor image and help font are created on each entry.
        Dim Pointer As New Surface(Application.StartupPath & "\images\pointer.png")
        Dim Txt As New FontSurface("Times", 10, FontStyle.Bold)
        ' A new hero starts hidden at (32, 160) until E places it; saving needs a placed hero, so
        ' an existing hero is shown right away.
        If (UserCharacter Is Nothing) Then
            UserCharacter = New Hero
            UserCharacter.MapX = 32
            UserCharacter.MapY = 10 * 16
            UserCharacter.AccX = 0
            UserCharacter.AccY = 0
            UserCharacter.Unaffected = 0
            UserCharacter.IsRendered = False

        Else
            UserCharacter.Unaffected = 0
            UserCharacter.IsRendered = True

        End If

        If (EnemyList Is Nothing) Then
            EnemyList = New List(Of BaseCreature)
        End If

        ' Cursor starts on tile (2, 2).
        EyeX = 32
        EyeY = 32

        Dim DisplayWidth As Integer = MyDisplayWidth
        Dim DisplayHeight As Integer = MyDisplayHeight

        MapActualWidth = Map.GameMap.GetLength(0) * 16
        MapActualHeight = Map.GameMap.GetLength(1) * 16
        MidDisplayX = MyDisplayWidth / 2
        MidDisplayY = MyDisplayHeight / 2

        If (MapActualWidth < DisplayWidth) Then
            DisplayWidth = MapActualWidth
        End If
        If (MapActualHeight < DisplayHeight) Then
            DisplayHeight = MapActualHeight
        End If
        GameTime1 = Environment.TickCount
        GameTime2 = GameTime1
        GameTimeDiff = 0

        While (GameWindow.IsClosed = False)

            GameTime2 = Environment.TickCount
            GameTimeDiff = (GameTime2 - GameTime1) / 20
            Display.BeginFrame()
            Display.Clear(255, 51, 153, 204)

            ' Map.RenderMap receives True in the editor, unlike the play loop and the demo.
            Map.RenderMap(True)

            UserCharacter.RenderCreature()
            For Each C In EnemyList
                C.RenderCreature()
            Next

            For Each B In BoxList
                B.RenderCreature()
            Next

            ' A black 100 px bar at the top holds the cursor position and the key help.
            Display.FillRect(0, 0, MyDisplayWidth, 100, Geometry.Color.Black)
            Txt.DrawText(0, 0, "X: " & EyeX)
            Txt.DrawText(0, 12, "Y: " & EyeY)
            Txt.DrawText(50, 0, "1: Empty Block")
            Txt.DrawText(50, 12, "2: Brick Block")
            Txt.DrawText(50, 24, "3: Grass Block")
            Txt.DrawText(50, 36, "4: Water Block")
            Txt.DrawText(50, 48, "5: Rocks Block")
            Txt.DrawText(50, 60, "A: Grass")
            Txt.DrawText(50, 72, "D: Leaves")
            Txt.DrawText(50, 84, "F: TreeTrank")
            Txt.DrawText(200, 0, "H: Full Tree")
            Txt.DrawText(200, 12, "I: Full Tree 2")
            Txt.DrawText(200, 24, "B: Tree Branches")
            Txt.DrawText(200, 36, "M: Spaceship")
            Txt.DrawText(200, 48, "N: Smoke")
            Txt.DrawText(200, 60, "O: Info")
            Txt.DrawText(200, 72, "P: Hut")
            Txt.DrawText(200, 84, "U: Action")

            Txt.DrawText(350, 0, "J: Gen. Random Map")
            Txt.DrawText(350, 12, "Q: Save Map")
            Txt.DrawText(350, 24, "W: Load Map")
            Txt.DrawText(350, 36, "E: Set Player")
            Txt.DrawText(350, 48, "R: Set Stupid Enemy")
            Txt.DrawText(350, 60, "T: Presistant Enemy")
            Txt.DrawText(350, 72, "L: Monkey Enemy")
            Txt.DrawText(350, 84, "Z: Spider")

            Txt.DrawText(500, 0, "Y: HealthBox")
            Txt.DrawText(500, 12, "S: Dynamite Box")
            Txt.DrawText(500, 24, "G: ShoeBox")
            Txt.DrawText(500, 36, "K: Bouncing Bomb")
            Txt.DrawText(500, 48, "C: Glove")
            Txt.DrawText(500, 60, "X: On-Off button")
            Txt.DrawText(500, 72, "6: Gate")
            Txt.DrawText(500, 84, "V: Space Ship")

            ' Tile keys write to the cursor's tile, e.g. EyeX 48, EyeY 64 is column 3, row 4.
            ' These flags are not cleared, so holding a key keeps repainting the same tile.
            Dim ChangeWasMade As Boolean = False
            If (Keyboard.Keys(KeyCode.D1) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                ChangeWasMade = True

            End If

            If (Keyboard.Keys(KeyCode.D2) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.BrickBlock
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.D3) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.GrassBlock
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.D4) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.WaterBlock
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.D5) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.RocksBlock
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.A) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.Grass
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.D) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.leaves
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.F) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.TreeTrank
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.H) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.FullTree
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.I) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.FullTree2
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.B) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.TreeBranches
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.M) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.BrokenSpaceShip
                ChangeWasMade = True
            End If
            If (Keyboard.Keys(KeyCode.P) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.Hut
                ChangeWasMade = True
            End If
            If (Keyboard.Keys(KeyCode.V) = True) Then
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.SpaceShip
                ChangeWasMade = True
            End If

            If (Keyboard.Keys(KeyCode.J) = True) Then
                ' Cancel returns an empty string, and CInt throws on empty or non-numeric text, so
                ' the map is laid only when all three answers are numbers.
                Dim RockLayers As String = InputBox("Enter the number of rock layers", "Rock layers", 3)
                Dim Trees As String = InputBox("Enter the number of trees", "Trees", 3)
                Dim Water As String = InputBox("Enter the number of water ponds", "Water", 3)
                If (IsNumeric(RockLayers) And IsNumeric(Trees) And IsNumeric(Water)) Then Map.CreateRandomMap(Map.GameMap.GetLength(0), Map.GameMap.GetLength(1), CInt(RockLayers), CInt(Trees), CInt(Water))
                ' The flag is cleared only after the three dialogs so that they are not reopened
                ' on the next frame.
                Keyboard.Keys(KeyCode.J) = False
            End If

            If (Keyboard.Keys(KeyCode.Q) = True) Then
                Keyboard.Keys(KeyCode.Q) = False
                ' Saving does nothing until a hero has been placed; Map.SaveMap receives the hero,
                ' enemies and boxes.
                If (UserCharacter.IsRendered = True) Then
                    Dim S As New SaveFileDialog
                    S.Filter = "*.map|*.map"
                    If (S.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                        Map.SaveMap(S.FileName, UserCharacter, EnemyList, BoxList)
                    End If
                End If
            End If

            If (Keyboard.Keys(KeyCode.W) = True) Then
                Keyboard.Keys(KeyCode.W) = False
                Dim S As New OpenFileDialog
                S.Filter = "*.map|*.map"
                If (S.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                    ' After loading, the pixel sizes are recomputed; the cursor is brought back
                    ' inside the new map by the clamp at the end of the frame.
                    Map.LoadMap(S.FileName, UserCharacter, EnemyList, BoxList)
                    MapActualWidth = Map.GameMap.GetLength(0) * 16
                    MapActualHeight = Map.GameMap.GetLength(1) * 16
                End If
            End If

            ' A 10 ms pause on every frame slows cursor movement and painting.
            System.Threading.Thread.Sleep(10)

            If (ChangeWasMade = True) Then
                ' After painting, anything anchored on this tile is cleared: one-tile objects sit
                ' at EyeY+16 and two-tile ones at EyeY+32, both at EyeX+8. The hero is hidden and
                ' moved to (0, 0); at most one enemy and one box go per frame. Exit For is needed
                ' because the loop bound is fixed when the loop starts and RemoveAt shortens the
                ' list.
                If ((UserCharacter.MapX = EyeX + 8 And UserCharacter.MapY = EyeY + 16) Or (UserCharacter.MapX = EyeX + 8 And UserCharacter.MapY = EyeY + 32)) Then
                    UserCharacter.IsRendered = False
                    UserCharacter.MapX = 0
                    UserCharacter.MapY = 0
                End If
                For X = 0 To EnemyList.Count - 1
                    If ((EnemyList(X).MapX = EyeX + 8 And EnemyList(X).MapY = EyeY + 16) Or (EnemyList(X).MapX = EyeX + 8 And EnemyList(X).MapY = EyeY + 32)) Then
                        EnemyList.RemoveAt(X)
                        Exit For
                    End If
                Next
                For X = 0 To BoxList.Count - 1
                    If ((BoxList(X).MapX = EyeX + 8 And BoxList(X).MapY = EyeY + 16) Or (BoxList(X).MapX = EyeX + 8 And BoxList(X).MapY = EyeY + 32)) Then
                        BoxList.RemoveAt(X)
                        Exit For
                    End If
                Next
            End If

            ' The cursor is drawn in screen coordinates: map pixels minus the view origin plus the
            ' view shift kept by Map.
            Pointer.Draw(EyeX - Map.ViewX1 + Map.ViewXShift, EyeY - Map.ViewY1 + Map.ViewYShift)


            Display.EndFrame()
            Core.KeepAlive()
            GameTime1 = GameTime2
            ' Escape disposes Setup and End stops the whole application at once, so unsaved edits
            ' are lost.
            If (Keyboard.Keys(KeyCode.Escape) = True) Then
                Setup.Dispose()
                End
            End If

            Dim KeyPressed As Boolean = False

            Dim KeyMove As Integer = 1

            ' Left Shift makes each step 100 tiles (1600 px) instead of one; the clamp at the end
            ' keeps the cursor on the map.
            If (Keyboard.Keys(KeyCode.LShift) = True) Then
                KeyMove = 100
            End If
            ' Each arrow key's flag is cleared once handled, so every reported press moves the
            ' cursor by one step in that direction.
            If (Keyboard.Keys(KeyCode.Up) = True) Then
                KeyPressed = True
                Keyboard.Keys(KeyCode.Up) = False
                If (LastButton = KeyCode.Up) Then
                    Alpha = Alpha + 1
                    If (Alpha > 50) Then
                        EyeY = EyeY - 16 * KeyMove
                    End If
                Else
                    LastButton = KeyCode.Up
                    Alpha = 0
                    EyeY = EyeY - 16 * KeyMove
                End If
            End If
            If (Keyboard.Keys(KeyCode.Down) = True) Then
                KeyPressed = True
                Keyboard.Keys(KeyCode.Down) = False
                If (LastButton = KeyCode.Down) Then
                    Alpha = Alpha + 1
                    If (Alpha > 50) Then
                        EyeY = EyeY + 16 * KeyMove
                    End If
                Else
                    LastButton = KeyCode.Down
                    Alpha = 0
                    EyeY = EyeY + 16 * KeyMove
                End If
            End If

            If (Keyboard.Keys(KeyCode.Right) = True) Then
                KeyPressed = True
                Keyboard.Keys(KeyCode.Right) = False
                If (LastButton = KeyCode.Right) Then
                    Alpha = Alpha + 1
                    If (Alpha > 50) Then
                        EyeX = EyeX + 16 * KeyMove
                    End If
                Else
                    LastButton = KeyCode.Right
                    Alpha = 0
                    EyeX = EyeX + 16 * KeyMove
                End If
            End If

            If (Keyboard.Keys(KeyCode.Left) = True) Then
                KeyPressed = True
                Keyboard.Keys(KeyCode.Left) = False
                If (LastButton = KeyCode.Left) Then
                    Alpha = Alpha + 1
                    If (Alpha > 50) Then
                        EyeX = EyeX - 16 * KeyMove
                    End If
                Else
                    LastButton = KeyCode.Left
                    Alpha = 0
                    EyeX = EyeX - 16 * KeyMove
                End If
            End If

            If (Keyboard.Keys(KeyCode.E) = True) Then
                KeyPressed = True
                ' Two-tile-tall things anchor at the centre bottom of the tile below and clear
                ' both tiles, or only this one on the bottom row. Example: EyeX 48, EyeY 64 gives
                ' MapX 56, MapY 96.
                UserCharacter.MapX = EyeX + 8
                UserCharacter.MapY = EyeY + 32

                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                If (EyeY \ 16 + 1 < Map.GameMap.GetLength(1)) Then Map.GameMap(EyeX \ 16, EyeY \ 16 + 1) = Map.MapBlockType.EmptyBlock

                UserCharacter.IsRendered = True

            End If

            ' Stupid enemies use the one-tile anchor and clear only the cursor tile. An enemy
            ' already at the same anchor is replaced, so holding R, whose flag is never cleared,
            ' does not stack copies.
            If (Keyboard.Keys(KeyCode.R) = True) Then
                KeyPressed = True
                Dim E As New StupidEnemy
                E.MapX = EyeX + 8
                E.MapY = EyeY + 16
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock

                For X = 0 To EnemyList.Count - 1
                    If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                        EnemyList.RemoveAt(X)
                        Exit For
                    End If
                Next

                EnemyList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.Z) = True) Then
                ' Unlike R, the Z flag is cleared, so one press places one spider at the one-tile
                ' anchor.
                Keyboard.Keys(KeyCode.Z) = False
                KeyPressed = True
                Dim E As New SpiderEnemy
                E.MapX = EyeX + 8
                E.MapY = EyeY + 16
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock

                For X = 0 To EnemyList.Count - 1
                    If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                        EnemyList.RemoveAt(X)
                        Exit For
                    End If
                Next

                EnemyList.Add(E)
            End If
            ' Persistent, monkey and smoke creatures use the two-tile anchor and clear the tile
            ' below too when it exists.
            If (Keyboard.Keys(KeyCode.T) = True) Then
                KeyPressed = True
                Dim E As New PresistantEnemy
                E.MapX = EyeX + 8
                E.MapY = EyeY + 32
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                If (EyeY \ 16 + 1 < Map.GameMap.GetLength(1)) Then Map.GameMap(EyeX \ 16, EyeY \ 16 + 1) = Map.MapBlockType.EmptyBlock

                For X = 0 To EnemyList.Count - 1
                    If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                        EnemyList.RemoveAt(X)
                        Exit For
                    End If
                Next

                EnemyList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.L) = True) Then
                KeyPressed = True
                Dim E As New MonkeyEnemy
                E.MapX = EyeX + 8
                E.MapY = EyeY + 32
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                If (EyeY \ 16 + 1 < Map.GameMap.GetLength(1)) Then Map.GameMap(EyeX \ 16, EyeY \ 16 + 1) = Map.MapBlockType.EmptyBlock

                For X = 0 To EnemyList.Count - 1
                    If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                        EnemyList.RemoveAt(X)
                        Exit For
                    End If
                Next

                EnemyList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.N) = True) Then
                KeyPressed = True
                Dim E As New Smoke
                E.MapX = EyeX + 8
                E.MapY = EyeY + 32
                Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                If (EyeY \ 16 + 1 < Map.GameMap.GetLength(1)) Then Map.GameMap(EyeX \ 16, EyeY \ 16 + 1) = Map.MapBlockType.EmptyBlock

                For X = 0 To EnemyList.Count - 1
                    If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                        EnemyList.RemoveAt(X)
                        Exit For
                    End If
                Next

                EnemyList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.O) = True) Then
                ' The flag is cleared before the dialog opens, so it is not reopened on the next
                ' frame. Cancel or empty text places nothing, and CRLF is turned into LF.
                Keyboard.Keys(KeyCode.O) = False
                KeyPressed = True
                Dim S As New TextReadWindow
                Dim MyMsg As String
                If (S.ShowDialog = Windows.Forms.DialogResult.Cancel) Then
                    MyMsg = ""
                Else
                    MyMsg = S.TextBox1.Text
                    MyMsg = MyMsg.Replace(vbCrLf, vbLf)
                End If

                If (MyMsg <> "") Then
                    Dim E As New Info
                    E.Message = MyMsg
                    E.MapX = EyeX + 8
                    E.MapY = EyeY + 32
                    Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                    If (EyeY \ 16 + 1 < Map.GameMap.GetLength(1)) Then Map.GameMap(EyeX \ 16, EyeY \ 16 + 1) = Map.MapBlockType.EmptyBlock

                    For X = 0 To EnemyList.Count - 1
                        If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                            EnemyList.RemoveAt(X)
                            Exit For
                        End If
                    Next

                    EnemyList.Add(E)
                End If
            End If
            ' The text typed here becomes the Action's ActionType, which RenderingSub returns when
            ' the hero touches it.
            If (Keyboard.Keys(KeyCode.U) = True) Then
                Keyboard.Keys(KeyCode.U) = False
                KeyPressed = True

                Dim S As New TextReadWindow
                Dim MyAction As String
                If (S.ShowDialog = Windows.Forms.DialogResult.Cancel) Then
                    MyAction = ""
                Else
                    MyAction = S.TextBox1.Text
                    MyAction = MyAction.Replace(vbCrLf, vbLf)
                End If

                If (MyAction <> "") Then
                    Dim E As New Action
                    E.ActionType = MyAction
                    E.MapX = EyeX + 8
                    E.MapY = EyeY + 32
                    Map.GameMap(EyeX \ 16, EyeY \ 16) = Map.MapBlockType.EmptyBlock
                    If (EyeY \ 16 + 1 < Map.GameMap.GetLength(1)) Then Map.GameMap(EyeX \ 16, EyeY \ 16 + 1) = Map.MapBlockType.EmptyBlock

                    For X = 0 To EnemyList.Count - 1
                        If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                            EnemyList.RemoveAt(X)
                            Exit For
                        End If
                    Next

                    EnemyList.Add(E)
                End If
            End If

            ' The text names the gate or gates this button drives, matched against each Gate's
            ' ObjectName; buttons and gates are placed without clearing any tiles.
            If (Keyboard.Keys(KeyCode.X) = True) Then
                Keyboard.Keys(KeyCode.X) = False
                KeyPressed = True

                Dim S As New TextReadWindow
                Dim MyAction As String
                If (S.ShowDialog = Windows.Forms.DialogResult.Cancel) Then
                    MyAction = ""
                Else
                    MyAction = S.TextBox1.Text
                    MyAction = MyAction.Replace(vbCrLf, vbLf)
                End If

                If (MyAction <> "") Then
                    Dim E As New OnOffButton
                    E.ObjectToAffact = MyAction
                    E.MapX = EyeX + 8
                    E.MapY = EyeY + 32


                    For X = 0 To EnemyList.Count - 1
                        If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                            EnemyList.RemoveAt(X)
                            Exit For
                        End If
                    Next

                    EnemyList.Add(E)
                End If
            End If

            ' The typed name is what an OnOffButton's ObjectToAffact must equal for that button to
            ' drive this gate.
            If (Keyboard.Keys(KeyCode.D6) = True) Then
                Keyboard.Keys(KeyCode.D6) = False
                KeyPressed = True

                Dim S As New TextReadWindow
                Dim MyAction As String
                If (S.ShowDialog = Windows.Forms.DialogResult.Cancel) Then
                    MyAction = ""
                Else
                    MyAction = S.TextBox1.Text
                    MyAction = MyAction.Replace(vbCrLf, vbLf)
                End If

                If (MyAction <> "") Then
                    Dim E As New Gate
                    E.ObjectName = MyAction
                    E.MapX = EyeX + 8
                    E.MapY = EyeY + 32


                    For X = 0 To EnemyList.Count - 1
                        If (EnemyList(X).MapX = E.MapX And EnemyList(X).MapY = E.MapY) Then
                            EnemyList.RemoveAt(X)
                            Exit For
                        End If
                    Next

                    EnemyList.Add(E)
                End If
            End If

            ' Boxes use the one-tile anchor and leave the tiles as they are; a box already at the
            ' same spot is replaced, so a held key does not stack copies.
            If (Keyboard.Keys(KeyCode.Y) = True) Then
                KeyPressed = True

                Dim E As New Box(Box.BoxContent.Health, EyeX + 8, EyeY + 16)
                For X = 0 To BoxList.Count - 1
                    If (BoxList(X).MapX = E.MapX And BoxList(X).MapY = E.MapY) Then
                        BoxList.RemoveAt(X)
                        Exit For
                    End If
                Next

                BoxList.Add(E)
            End If

            If (Keyboard.Keys(KeyCode.C) = True) Then
                KeyPressed = True

                Dim E As New Box(Box.BoxContent.Glove, EyeX + 8, EyeY + 16)

                For X = 0 To BoxList.Count - 1
                    If (BoxList(X).MapX = E.MapX And BoxList(X).MapY = E.MapY) Then
                        BoxList.RemoveAt(X)
                        Exit For
                    End If
                Next

                BoxList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.S) = True) Then
                KeyPressed = True

                Dim E As New Box(Box.BoxContent.Dynamite, EyeX + 8, EyeY + 16)


                For X = 0 To BoxList.Count - 1
                    If (BoxList(X).MapX = E.MapX And BoxList(X).MapY = E.MapY) Then
                        BoxList.RemoveAt(X)
                        Exit For
                    End If
                Next

                BoxList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.K) = True) Then
                KeyPressed = True

                Dim E As New Box(Box.BoxContent.BounceingBomb, EyeX + 8, EyeY + 16)
                For X = 0 To BoxList.Count - 1
                    If (BoxList(X).MapX = E.MapX And BoxList(X).MapY = E.MapY) Then
                        BoxList.RemoveAt(X)
                        Exit For
                    End If
                Next

                BoxList.Add(E)
            End If
            If (Keyboard.Keys(KeyCode.G) = True) Then
                KeyPressed = True

                Dim E As New Box(Box.BoxContent.Shoe, EyeX + 8, EyeY + 16)
                For X = 0 To BoxList.Count - 1
                    If (BoxList(X).MapX = E.MapX And BoxList(X).MapY = E.MapY) Then
                        BoxList.RemoveAt(X)
                        Exit For
                    End If
                Next

                BoxList.Add(E)
            End If
            ' A frame that handled any placement or arrow key resets LastButton to 0.
            If (KeyPressed = True) Then LastButton = 0

            ' Keeps the cursor on the map's tiles, e.g. a 100-tile-wide map allows EyeX from 0 to
            ' 1584; this runs every frame, so it also covers Shift jumps and newly loaded maps.
            If (EyeX < 0) Then EyeX = 0
            If (EyeX >= (Map.GameMap.GetLength(0) - 1) * 16) Then EyeX = (Map.GameMap.GetLength(0) - 1) * 16

            If (EyeY < 0) Then EyeY = 0
            If (EyeY >= (Map.GameMap.GetLength(1) - 1) * 16) Then EyeY = (Map.GameMap.GetLength(1) - 1) * 16
        End While
    End Sub

End Module
