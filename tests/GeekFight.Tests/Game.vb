Imports AgateLib.InputLib
''' <summary>
''' What the tests share: the game display started as MainForm starts it, on a small window, and
''' small maps made by Map.CreateEmptyMap, whose bottom brick row (row 16) everything stands on.
''' </summary>
Module Game
    Public Const FloorY As Single = 16 * 16

    ''' <summary>
    ''' Closes what an earlier test left open, releases every key, and starts the display afresh
    ''' with no hero, no lists and a seeded random number generator.
    ''' </summary>
    Public Sub Start()
        CloseWindows()
        For Each Key As KeyCode In [Enum].GetValues(GetType(KeyCode))
            Keyboard.Keys(Key) = False
        Next
        RandomNumberGenerator = New Random(1)
        UserCharacter = Nothing
        EnemyList = Nothing
        BoxList = Nothing
        DynamiteAndBombList = Nothing
        MyDisplayWidth = 320
        MyDisplayHeight = 240
        Assert.True(New MainForm().StartDisplay())
    End Sub

    ''' <summary>
    ''' An empty map Width x 20 blocks with a fresh hero and lists, the hero standing in column
    ''' HeroColumn.
    ''' </summary>
    Public Sub NewMap(ByVal Width As Integer, ByVal HeroColumn As Integer)
        Map.CreateEmptyMap(Width, 20)
        UserCharacter = New Hero
        EnemyList = New List(Of BaseCreature)
        BoxList = New List(Of Box)
        DynamiteAndBombList = New List(Of BaseCreature)
        UserCharacter.MapX = HeroColumn * 16 + 8
        UserCharacter.MapY = FloorY
    End Sub

    ''' <summary>
    ''' Adds Creature to EnemyList, standing in Column.
    ''' </summary>
    Public Function Add(Of T As BaseCreature)(ByVal Creature As T, ByVal Column As Integer) As T
        Creature.MapX = Column * 16 + 8
        Creature.MapY = FloorY
        EnemyList.Add(Creature)
        Return Creature
    End Function

    Public Sub Wall(ByVal Column As Integer, ByVal Height As Integer)
        For Y = 16 - Height To 15
            Map.GameMap(Column, Y) = Map.MapBlockType.BrickBlock
        Next
    End Sub

    ''' <summary>
    ''' Runs Work once, Milliseconds from now, while a game loop lets the window's events in.
    ''' </summary>
    Public Sub After(ByVal Milliseconds As Integer, ByVal Work As System.Action)
        Dim Clock As New Timer With {.Interval = Milliseconds}
        AddHandler Clock.Tick, Sub()
                                   Clock.Stop()
                                   Work()
                               End Sub
        Clock.Start()
    End Sub

    ''' <summary>
    ''' Runs each step in turn, 300 ms apart, the first 300 ms from now, while a game loop or a
    ''' dialog lets the window's events in.
    ''' </summary>
    Public Sub InTurn(ByVal ParamArray Steps() As System.Action)
        Dim Done As Integer = 0
        Dim Clock As New Timer With {.Interval = 300}
        AddHandler Clock.Tick, Sub()
                                   Done += 1
                                   If Done = Steps.Length Then Clock.Stop()
                                   Steps(Done - 1)()
                               End Sub
        Clock.Start()
    End Sub

    ''' <summary>
    ''' The dialog on show: the window opened last.
    ''' </summary>
    Public Function Dialog() As Form
        Return Application.OpenForms(Application.OpenForms.Count - 1)
    End Function

    ''' <summary>
    ''' Plays the map until Esc, pressed Milliseconds from now, or until play ends sooner.
    ''' </summary>
    Public Function PlayFor(ByVal Milliseconds As Integer) As String
        After(Milliseconds, Sub() Keyboard.Keys(KeyCode.Escape) = True)
        Return RenderingSub()
    End Function

    ''' <summary>
    ''' Closes every open window, as a user closes the game window.
    ''' </summary>
    Public Sub CloseWindows()
        For I = Application.OpenForms.Count - 1 To 0 Step -1
            Application.OpenForms(I).Close()
        Next
    End Sub
End Module
