' Stand-in for AgateLib's input (no package registry serves AgateLib), written from the calls that
' GeekFight makes: the game window's key presses and releases set Keyboard.Keys.
Namespace InputLib
    ''' <summary>
    ''' Numbered as Windows Forms numbers its keys, so the window's key codes are these. Windows
    ''' Forms reports either shift key as ShiftKey (16).
    ''' </summary>
    Public Enum KeyCode
        Enter = 13
        LShift = 16
        Escape = 27
        Space = 32
        Left = 37
        Up
        Right
        Down
        D1 = 49
        D2
        D3
        D4
        D5
        D6
        A = 65
        B
        C
        D
        E
        F
        G
        H
        I
        J
        K
        L
        M
        N
        O
        P
        Q
        R
        S
        T
        U
        V
        W
        X
        Y
        Z
    End Enum

    Public NotInheritable Class Keyboard
        Private Shared ReadOnly Held(255) As Boolean

        ''' <summary>
        ''' True from a key's press to its release; the game also clears keys that it has read.
        ''' </summary>
        Public Shared Property Keys(ByVal Key As KeyCode) As Boolean
            Get
                Return Held(Key)
            End Get
            Set(ByVal Value As Boolean)
                Held(Key) = Value
            End Set
        End Property
    End Class

    Public NotInheritable Class Mouse
        Public Shared Sub Hide()
            Windows.Forms.Cursor.Hide()
        End Sub
    End Class
End Namespace
