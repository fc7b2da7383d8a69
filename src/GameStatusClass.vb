''' <summary>
''' Draws the top status panel for the given Hero: a black backing strip, an HP bar, an Air bar
''' while air is below full, and a row of item icons. Surfaces and the font load on the first
''' RenderStatus call and are kept in fields for later calls. Icons are laid out left to right by a
''' running slot counter, so their positions depend on which items the character holds.
''' </summary>
Public Class GameStatusClass
    Public BlackBox As AgateLib.DisplayLib.Surface
    Public TextSurface As AgateLib.DisplayLib.FontSurface
    Public Shoe As AgateLib.DisplayLib.Surface
    Public Dynamite As AgateLib.DisplayLib.Surface
    Public BouncingBomb As AgateLib.DisplayLib.Surface
    Public Glove As AgateLib.DisplayLib.Surface
    Public HeroIcon As AgateLib.DisplayLib.Surface
    Public HeroineIcon As AgateLib.DisplayLib.Surface
    Public AxeIcon As AgateLib.DisplayLib.Surface

    Public Sub RenderStatus(ByVal YourChar As Hero)
        Dim CurrentShoe, i, j, x, HPBarWidth As Integer

        CurrentShoe = 0
        ' Only BlackBox is tested because all the surfaces and the font are created together in
        ' this block.
        If IsNothing(BlackBox) Then
            BlackBox = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\black.bmp")
            Shoe = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\shoe.png")
            TextSurface = New AgateLib.DisplayLib.FontSurface("Times", 10.0, AgateLib.DisplayLib.FontStyle.Bold)
            Dynamite = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\dynamite.png")
            BouncingBomb = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\bomb.png")
            Glove = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\glove.png")
            HeroIcon = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\heroicon.png")
            HeroineIcon = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\heroineicon.png")
            AxeIcon = New AgateLib.DisplayLib.Surface(Application.StartupPath & "\images\axeicon.png")
        End If

        ' The black tile repeats across the display width and down to at least 70 pixels; the + 1
        ' adds a tile so a partial remainder is covered, e.g. a 640-pixel width with 32-pixel
        ' tiles gives j from 0 to 21.
        For j = 0 To GameDisplayObject.MyDisplayWidth \ BlackBox.SurfaceWidth + 1
            For i = 0 To 70 \ BlackBox.SurfaceHeight + 1
                BlackBox.Draw(j * BlackBox.SurfaceWidth, i * BlackBox.SurfaceHeight)
            Next i
        Next j

        ' The / operator divides in floating point and the result is rounded into the Integer, so
        ' 37 of 50 HP gives 74. The fill starts one pixel inside the 101 by 11 outline, so a full
        ' 100-pixel bar fits within it.
        HPBarWidth = YourChar.CurrentHP / YourChar.MaxHP * 100
        AgateLib.DisplayLib.Display.DrawRect(10, 20, 101, 11, AgateLib.Geometry.Color.White)
        AgateLib.DisplayLib.Display.FillRect(11, 21, HPBarWidth, 10, AgateLib.Geometry.Color.Red)
        TextSurface.DrawText(10, 0, "HP")
        ' Air of 30000 or more counts as full and hides the bar; below that it scales the same
        ' way, e.g. 15000 gives a 50-pixel fill.
        If YourChar.Air < 30000 Then
            x = YourChar.Air / 30000 * 100
            AgateLib.DisplayLib.Display.DrawRect(130, 20, 101, 11, AgateLib.Geometry.Color.White)
            AgateLib.DisplayLib.Display.FillRect(131, 21, x, 10, AgateLib.Geometry.Color.FromArgb(255, 100, 100, 255))
            TextSurface.DrawText(130, 0, "Air")
        End If

        ' CurrentShoe counts icon slots already used: each drawn icon goes 40 pixels right of the
        ' previous one, in the fixed order shoe, dynamite, bombs, glove, the two character icons,
        ' axe, and absent items leave no gap.
        If YourChar.HasShoe Then
            Shoe.Draw(10 + CurrentShoe * 40, 40)
            CurrentShoe = CurrentShoe + 1
        End If
        If YourChar.DynamiteCount > 0 Then
            ' The selected weapon is drawn opaque and a held but unselected one at half alpha; its
            ' count is printed below the icon.
            If YourChar.CurrentWeapon = Box.BoxContent.Dynamite Then
                Dynamite.Alpha = 1.0
            Else
                Dynamite.Alpha = 0.5
            End If
            Dynamite.Draw(10 + CurrentShoe * 40, 40)
            TextSurface.DrawText(10 + CurrentShoe * 40 + 10, 70, YourChar.DynamiteCount.ToString)
            CurrentShoe = CurrentShoe + 1
        End If
        If YourChar.BouncingBombCount > 0 Then
            If YourChar.CurrentWeapon = Box.BoxContent.BounceingBomb Then
                BouncingBomb.Alpha = 1.0
            Else
                BouncingBomb.Alpha = 0.5
            End If
            BouncingBomb.Draw(10 + CurrentShoe * 40, 40)
            TextSurface.DrawText(10 + CurrentShoe * 40 + 10, 70, YourChar.BouncingBombCount.ToString)
            CurrentShoe = CurrentShoe + 1
        End If
        If YourChar.HasGlove Then
            Glove.Draw(10 + CurrentShoe * 40, 40)
            CurrentShoe = CurrentShoe + 1
        End If
        ' Both character icons are drawn, heroine first, and the one matching the current
        ' CreatureType is opaque.
        If YourChar.CanSwitchWithOtherPlayer Then
            If YourChar.CreatureType = CretureTypeEnum.CreatureType_Hero Then
                HeroIcon.Alpha = 1.0
                HeroineIcon.Alpha = 0.5
            Else
                HeroIcon.Alpha = 0.5
                HeroineIcon.Alpha = 1.0
            End If
            HeroineIcon.Draw(10 + CurrentShoe * 40, 40)
            CurrentShoe = CurrentShoe + 1
            HeroIcon.Draw(10 + CurrentShoe * 40, 40)
            CurrentShoe = CurrentShoe + 1
        End If
        If YourChar.HasAxe Then
            If YourChar.CurrentWeapon = Box.BoxContent.Axe Then
                AxeIcon.Alpha = 1.0
                AxeIcon.Draw(10 + CurrentShoe * 40, 40)
                CurrentShoe = CurrentShoe + 1
            Else
                AxeIcon.Alpha = 0.5
                AxeIcon.Draw(10 + CurrentShoe * 40, 40)
                CurrentShoe = CurrentShoe + 1
            End If
        End If

    End Sub
End Class
