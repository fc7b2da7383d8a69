' Stand-in for AgateLib's input: the game window's key events fill the key table, and the pointer
' is the Windows Forms cursor.
Imports System.Collections.Generic

Namespace InputLib
    Public Class Keyboard
        Private Shared ReadOnly KeysDown As New Dictionary(Of KeyCode, Boolean)

        ''' <summary>
        ''' True while the key is down in the game window. Setting it False clears it until the key
        ''' goes down again.
        ''' </summary>
        Public Shared Property Keys(key As KeyCode) As Boolean
            Get
                Dim down As Boolean
                KeysDown.TryGetValue(key, down)
                Return down
            End Get
            Set(value As Boolean)
                KeysDown(key) = value
            End Set
        End Property

        Friend Shared Sub ReleaseAll()
            KeysDown.Clear()
        End Sub
    End Class

    Public Class Mouse
        Public Shared Sub Hide()
            System.Windows.Forms.Cursor.Hide()
        End Sub
    End Class

    ''' <summary>The values are those of System.Windows.Forms.Keys, so key events map directly.</summary>
    Public Enum KeyCode
        None = 0
        BackSpace = 8
        Tab = 9
        LineFeed = 10
        Clear = 12
        Enter = 13
        [Return] = 13
        Ctrl = 17
        Alt = 18
        Pause = 19
        CapsLock = 20
        Escape = 27
        Space = 32
        PageUp = 33
        PageDown = 34
        [End] = 35
        Home = 36
        Left = 37
        Up = 38
        Right = 39
        Down = 40
        [Select] = 41
        Print = 42
        Execute = 43
        PrintScreen = 44
        Insert = 45
        Delete = 46
        Help = 47
        D0 = 48
        D1
        D2
        D3
        D4
        D5
        D6
        D7
        D8
        D9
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
        WinLeft = 91
        WinRight = 92
        Menu = 93
        Sleep = 95
        NumPad0 = 96
        NumPad1
        NumPad2
        NumPad3
        NumPad4
        NumPad5
        NumPad6
        NumPad7
        NumPad8
        NumPad9
        NumPadMultiply = 106
        NumPadPlus = 107
        Separator = 108
        NumPadMinus = 109
        NumPadPeriod = 110
        NumPadSlash = 111
        F1 = 112
        F2
        F3
        F4
        F5
        F6
        F7
        F8
        F9
        F10
        F11
        F12
        F13
        F14
        F15
        F16
        F17
        F18
        F19
        F20
        F21
        F22
        F23
        F24
        NumLock = 144
        ScrollLock = 145
        CtrlLeft = 162
        CtrlRight = 163
        BrowserBack = 166
        BrowserForward = 167
        BrowserRefresh = 168
        BrowserStop = 169
        BrowserSearch = 170
        BrowserFavorites = 171
        BrowserHome = 172
        VolumeMute = 173
        VolumeDown = 174
        VolumeUp = 175
        MediaNextTrack = 176
        MediaPreviousTrack = 177
        MediaStop = 178
        MediaPlayPause = 179
        LaunchMail = 180
        SelectMedia = 181
        LaunchApplication1 = 182
        LaunchApplication2 = 183
        Semicolon = 186
        Plus = 187
        Comma = 188
        Minus = 189
        Period = 190
        Slash = 191
        Tilde = 192
        OpenBrackets = 219
        BackSlash = 220
        CloseBrackets = 221
        Quotes = 222
    End Enum
End Namespace
