' Takes a snapshot of a fixed set of keys from AgateLib's Keyboard.Keys table into public Is flags
' each time UpdateControlInputStatusFromKeyboard runs. Before each new read, the previous snapshot
' is kept in the matching Old flags. Comparing a key's Is flag with its Old partner tells whether
' it changed between two calls. ResetAllKeyboardKeyState works on the library's key table instead,
' writing False for a much wider list of keys. Its effect reaches the Is and Old flags only
' through the next update call.
Imports AgateLib
Imports AgateLib.InputLib
Imports AgateLib.DisplayLib
Imports AgateLib.Geometry
Imports AgateLib.BitmapLib
Imports System

Public Class GameInputClass
    ''' <summary>
    ''' Each Is flag holds the key state read by the most recent update call, not the live keyboard.
    ''' All of them are False until the first call.
    ''' </summary>
    Public IsUp As Boolean
    Public IsDown As Boolean
    Public IsLeft As Boolean
    Public IsRight As Boolean
    Public Is1 As Boolean
    Public Is2 As Boolean
    Public Is3 As Boolean
    Public Is4 As Boolean
    Public Is5 As Boolean
    Public Is6 As Boolean
    Public Is7 As Boolean
    Public Is8 As Boolean
    Public Is9 As Boolean
    Public Is0 As Boolean
    ''' <summary>
    ''' The casing differs from the Old partner OldEsc; pairs are matched by key, not by exact
    ''' spelling.
    ''' </summary>
    Public IsESC As Boolean
    Public IsSpace As Boolean
    Public IsEnter As Boolean
    Public IsControl As Boolean
    Public IsP As Boolean
    Public IsA As Boolean
    Public IsS As Boolean
    Public IsD As Boolean
    Public IsF As Boolean
    Public IsG As Boolean
    Public IsH As Boolean
    Public IsQ As Boolean
    Public IsY As Boolean
    Public IsU As Boolean
    Public IsI As Boolean
    Public IsO As Boolean
    Public IsW As Boolean
    Public IsZ As Boolean
    Public IsJ As Boolean
    Public IsK As Boolean
    Public IsL As Boolean
    Public IsX As Boolean
    Public IsC As Boolean

    ''' <summary>
    ''' Each Old flag pairs with the Is flag for the same key and holds the value it had before the
    ''' latest update. Traced example across two calls: a key down both times gives Is True and Old
    ''' True. A key first pressed before the second call gives Is True and Old False. A key let go
    ''' gives Is False and Old True.
    ''' </summary>
    Public OldRight As Boolean
    Public OldUp As Boolean
    Public OldDown As Boolean
    Public OldLeft As Boolean
    Public Old1 As Boolean
    Public Old2 As Boolean
    Public Old3 As Boolean
    Public Old4 As Boolean
    Public Old5 As Boolean
    Public Old6 As Boolean
    Public Old7 As Boolean
    Public Old8 As Boolean
    Public Old9 As Boolean
    Public Old0 As Boolean
    Public OldEsc As Boolean
    Public OldSpace As Boolean
    Public OldEnter As Boolean
    Public OldControl As Boolean
    Public OldP As Boolean
    Public OldA As Boolean
    Public OldS As Boolean
    Public OldD As Boolean
    Public OldF As Boolean
    Public OldG As Boolean
    Public OldH As Boolean
    Public OldQ As Boolean
    Public OldY As Boolean
    Public OldU As Boolean
    Public OldI As Boolean
    Public OldO As Boolean
    Public OldW As Boolean
    Public OldZ As Boolean
    Public OldJ As Boolean
    Public OldK As Boolean
    Public OldL As Boolean
    Public OldX As Boolean
    Public OldC As Boolean

    ''' <summary>
    ''' Shifts the current snapshot into the Old flags and then fills the Is flags from
    ''' Keyboard.Keys. One call per frame keeps the Old values exactly one call behind.
    ''' </summary>
    Public Sub UpdateControlInputStatusFromKeyboard()
        ' All copies must come before any read. If a key's read came first, its Old flag would
        ' equal its Is flag and a press or release would never show as a change.
        OldSpace = IsSpace
        OldUp = IsUp
        OldDown = IsDown
        OldLeft = IsLeft
        OldRight = IsRight
        Old1 = Is1
        Old2 = Is2
        Old3 = Is3
        Old4 = Is4
        Old5 = Is5
        Old6 = Is6
        Old7 = Is7
        Old8 = Is8
        Old9 = Is9
        Old0 = Is0
        OldEnter = IsEnter
        OldEsc = IsESC
        OldControl = IsControl
        OldP = IsP
        OldA = IsA
        OldS = IsS
        OldD = IsD
        OldF = IsF
        OldG = IsG
        OldH = IsH
        OldQ = IsQ
        OldY = IsY
        OldU = IsU
        OldI = IsI
        OldO = IsO
        OldW = IsW
        OldZ = IsZ
        OldJ = IsJ
        OldK = IsK
        OldL = IsL
        OldX = IsX
        OldC = IsC
        ' Only the keys listed here are sampled. A key gets new Is and Old flags only if it is
        ' added in both halves of this method.
        IsUp = Keyboard.Keys(KeyCode.Up)
        IsDown = Keyboard.Keys(KeyCode.Down)
        IsLeft = Keyboard.Keys(KeyCode.Left)
        IsRight = Keyboard.Keys(KeyCode.Right)
        ' D0 to D9 are KeyCode members separate from NumPad0 to NumPad9, which this method never
        ' samples.
        Is1 = Keyboard.Keys(KeyCode.D1)
        Is2 = Keyboard.Keys(KeyCode.D2)
        Is3 = Keyboard.Keys(KeyCode.D3)
        Is4 = Keyboard.Keys(KeyCode.D4)
        Is5 = Keyboard.Keys(KeyCode.D5)
        Is6 = Keyboard.Keys(KeyCode.D6)
        Is7 = Keyboard.Keys(KeyCode.D7)
        Is8 = Keyboard.Keys(KeyCode.D8)
        Is9 = Keyboard.Keys(KeyCode.D9)
        Is0 = Keyboard.Keys(KeyCode.D0)
        IsESC = Keyboard.Keys(KeyCode.Escape)
        IsEnter = Keyboard.Keys(KeyCode.Enter)
        IsSpace = Keyboard.Keys(KeyCode.Space)
        ' The generic Ctrl code is read here. CtrlLeft and CtrlRight are separate codes that only
        ' the reset method touches.
        IsControl = Keyboard.Keys(KeyCode.Ctrl)
        IsP = Keyboard.Keys(KeyCode.P)
        IsA = Keyboard.Keys(KeyCode.A)
        IsS = Keyboard.Keys(KeyCode.S)
        IsD = Keyboard.Keys(KeyCode.D)
        IsF = Keyboard.Keys(KeyCode.F)
        IsG = Keyboard.Keys(KeyCode.G)
        IsH = Keyboard.Keys(KeyCode.H)
        IsQ = Keyboard.Keys(KeyCode.Q)
        IsY = Keyboard.Keys(KeyCode.Y)
        IsU = Keyboard.Keys(KeyCode.U)
        IsI = Keyboard.Keys(KeyCode.I)
        IsO = Keyboard.Keys(KeyCode.O)
        IsW = Keyboard.Keys(KeyCode.W)
        IsZ = Keyboard.Keys(KeyCode.Z)
        IsJ = Keyboard.Keys(KeyCode.J)
        IsK = Keyboard.Keys(KeyCode.K)
        IsL = Keyboard.Keys(KeyCode.L)
        IsX = Keyboard.Keys(KeyCode.X)
        IsC = Keyboard.Keys(KeyCode.C)
    End Sub
    ''' <summary>
    ''' Assigns False into the library's key table for the keys listed below, without touching the
    ''' Is or Old flags. After a reset, the next update reads False for a cleared key unless the
    ''' library has set it again in between. Any key that was down then shows Old True and Is False,
    ''' which reads as a release.
    ''' </summary>
    Public Sub ResetAllKeyboardKeyState()
        ' The list runs roughly alphabetically by KeyCode name. It covers many keys the update
        ' never samples, such as function, browser, media and keypad keys.
        Keyboard.Keys(KeyCode.A) = False 'This sub to reset keyboard state.
        Keyboard.Keys(KeyCode.Alt) = False
        Keyboard.Keys(KeyCode.B) = False
        Keyboard.Keys(KeyCode.BackSlash) = False
        Keyboard.Keys(KeyCode.BackSpace) = False
        Keyboard.Keys(KeyCode.BrowserBack) = False
        Keyboard.Keys(KeyCode.BrowserFavorites) = False
        Keyboard.Keys(KeyCode.BrowserForward) = False
        Keyboard.Keys(KeyCode.BrowserHome) = False
        Keyboard.Keys(KeyCode.BrowserRefresh) = False
        Keyboard.Keys(KeyCode.BrowserSearch) = False
        Keyboard.Keys(KeyCode.BrowserStop) = False
        Keyboard.Keys(KeyCode.C) = False
        Keyboard.Keys(KeyCode.CapsLock) = False
        Keyboard.Keys(KeyCode.Clear) = False
        Keyboard.Keys(KeyCode.CloseBrackets) = False
        Keyboard.Keys(KeyCode.Comma) = False
        ' Ctrl is cleared together with CtrlLeft and CtrlRight, so no form of the control key is
        ' left set.
        Keyboard.Keys(KeyCode.Ctrl) = False
        Keyboard.Keys(KeyCode.CtrlLeft) = False
        Keyboard.Keys(KeyCode.CtrlRight) = False
        Keyboard.Keys(KeyCode.D) = False
        Keyboard.Keys(KeyCode.D0) = False
        Keyboard.Keys(KeyCode.D1) = False
        Keyboard.Keys(KeyCode.D2) = False
        Keyboard.Keys(KeyCode.D3) = False
        Keyboard.Keys(KeyCode.D4) = False
        Keyboard.Keys(KeyCode.D5) = False
        Keyboard.Keys(KeyCode.D6) = False
        Keyboard.Keys(KeyCode.D7) = False
        Keyboard.Keys(KeyCode.D8) = False
        Keyboard.Keys(KeyCode.D9) = False
        Keyboard.Keys(KeyCode.Delete) = False
        Keyboard.Keys(KeyCode.Down) = False
        Keyboard.Keys(KeyCode.E) = False
        Keyboard.Keys(KeyCode.End) = False
        ' Enter is cleared here and Return further down. The update reads only Enter.
        Keyboard.Keys(KeyCode.Enter) = False
        ' Clearing Escape keeps the update from reading an Escape press made before the reset.
        Keyboard.Keys(KeyCode.Escape) = False
        Keyboard.Keys(KeyCode.Execute) = False
        Keyboard.Keys(KeyCode.F) = False
        Keyboard.Keys(KeyCode.F1) = False
        Keyboard.Keys(KeyCode.F10) = False
        Keyboard.Keys(KeyCode.F11) = False
        Keyboard.Keys(KeyCode.F12) = False
        Keyboard.Keys(KeyCode.F13) = False
        Keyboard.Keys(KeyCode.F14) = False
        Keyboard.Keys(KeyCode.F15) = False
        Keyboard.Keys(KeyCode.F16) = False
        Keyboard.Keys(KeyCode.F17) = False
        Keyboard.Keys(KeyCode.F18) = False
        Keyboard.Keys(KeyCode.F19) = False
        Keyboard.Keys(KeyCode.F20) = False
        Keyboard.Keys(KeyCode.F2) = False
        Keyboard.Keys(KeyCode.F21) = False
        Keyboard.Keys(KeyCode.F22) = False
        Keyboard.Keys(KeyCode.F23) = False
        Keyboard.Keys(KeyCode.F24) = False
        Keyboard.Keys(KeyCode.F3) = False
        Keyboard.Keys(KeyCode.F4) = False
        Keyboard.Keys(KeyCode.F5) = False
        Keyboard.Keys(KeyCode.F6) = False
        Keyboard.Keys(KeyCode.F7) = False
        Keyboard.Keys(KeyCode.F8) = False
        Keyboard.Keys(KeyCode.F9) = False
        Keyboard.Keys(KeyCode.G) = False
        Keyboard.Keys(KeyCode.H) = False
        Keyboard.Keys(KeyCode.Help) = False
        Keyboard.Keys(KeyCode.Home) = False
        Keyboard.Keys(KeyCode.I) = False
        Keyboard.Keys(KeyCode.Insert) = False
        Keyboard.Keys(KeyCode.J) = False
        Keyboard.Keys(KeyCode.K) = False
        Keyboard.Keys(KeyCode.L) = False
        Keyboard.Keys(KeyCode.LaunchApplication1) = False
        Keyboard.Keys(KeyCode.LaunchApplication2) = False
        Keyboard.Keys(KeyCode.LaunchMail) = False
        Keyboard.Keys(KeyCode.LineFeed) = False
        Keyboard.Keys(KeyCode.Left) = False
        Keyboard.Keys(KeyCode.M) = False
        Keyboard.Keys(KeyCode.MediaNextTrack) = False
        Keyboard.Keys(KeyCode.MediaPlayPause) = False
        Keyboard.Keys(KeyCode.MediaPreviousTrack) = False
        Keyboard.Keys(KeyCode.MediaStop) = False
        Keyboard.Keys(KeyCode.Menu) = False
        Keyboard.Keys(KeyCode.Minus) = False
        Keyboard.Keys(KeyCode.N) = False
        ' KeyCode.None is cleared like any other entry.
        Keyboard.Keys(KeyCode.None) = False
        Keyboard.Keys(KeyCode.NumLock) = False
        ' The keypad digits are cleared here even though the update reads only the top-row digit
        ' codes.
        Keyboard.Keys(KeyCode.NumPad0) = False
        Keyboard.Keys(KeyCode.NumPad1) = False
        Keyboard.Keys(KeyCode.NumPad2) = False
        Keyboard.Keys(KeyCode.NumPad3) = False
        Keyboard.Keys(KeyCode.NumPad4) = False
        Keyboard.Keys(KeyCode.NumPad5) = False
        Keyboard.Keys(KeyCode.NumPad6) = False
        Keyboard.Keys(KeyCode.NumPad7) = False
        Keyboard.Keys(KeyCode.NumPad8) = False
        Keyboard.Keys(KeyCode.NumPad9) = False
        Keyboard.Keys(KeyCode.NumPadMinus) = False
        Keyboard.Keys(KeyCode.NumPadMultiply) = False
        Keyboard.Keys(KeyCode.NumPadPeriod) = False
        Keyboard.Keys(KeyCode.NumPadPlus) = False
        Keyboard.Keys(KeyCode.NumPadSlash) = False
        Keyboard.Keys(KeyCode.O) = False
        Keyboard.Keys(KeyCode.OpenBrackets) = False
        Keyboard.Keys(KeyCode.P) = False
        Keyboard.Keys(KeyCode.PageDown) = False
        Keyboard.Keys(KeyCode.PageUp) = False
        Keyboard.Keys(KeyCode.Pause) = False
        Keyboard.Keys(KeyCode.Period) = False
        Keyboard.Keys(KeyCode.Plus) = False
        Keyboard.Keys(KeyCode.Print) = False
        Keyboard.Keys(KeyCode.PrintScreen) = False
        Keyboard.Keys(KeyCode.Q) = False
        Keyboard.Keys(KeyCode.Quotes) = False
        Keyboard.Keys(KeyCode.R) = False
        Keyboard.Keys(KeyCode.Return) = False
        Keyboard.Keys(KeyCode.Right) = False
        Keyboard.Keys(KeyCode.S) = False
        Keyboard.Keys(KeyCode.ScrollLock) = False
        Keyboard.Keys(KeyCode.Select) = False
        Keyboard.Keys(KeyCode.SelectMedia) = False
        Keyboard.Keys(KeyCode.Semicolon) = False
        Keyboard.Keys(KeyCode.Separator) = False
        Keyboard.Keys(KeyCode.Slash) = False
        Keyboard.Keys(KeyCode.Sleep) = False
        ' Space, like the other keys the update samples, is cleared so its next read starts from
        ' False unless the library sets it again.
        Keyboard.Keys(KeyCode.Space) = False
        Keyboard.Keys(KeyCode.T) = False
        Keyboard.Keys(KeyCode.Tab) = False
        Keyboard.Keys(KeyCode.Tilde) = False
        Keyboard.Keys(KeyCode.U) = False
        Keyboard.Keys(KeyCode.Up) = False
        Keyboard.Keys(KeyCode.V) = False
        Keyboard.Keys(KeyCode.VolumeDown) = False
        Keyboard.Keys(KeyCode.VolumeMute) = False
        Keyboard.Keys(KeyCode.VolumeUp) = False
        Keyboard.Keys(KeyCode.W) = False
        ' The Windows keys are cleared individually; no combined code is used for them here.
        Keyboard.Keys(KeyCode.WinLeft) = False
        Keyboard.Keys(KeyCode.WinRight) = False
        Keyboard.Keys(KeyCode.X) = False
        Keyboard.Keys(KeyCode.Y) = False
        ' Z is the last entry, so the reset ends with the alphabet's final letter. Any KeyCode not
        ' named in this method keeps whatever value the library holds.
        Keyboard.Keys(KeyCode.Z) = False
    End Sub
End Class
