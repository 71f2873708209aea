' Draws the status strip at the top of the screen. It tiles a black image over the top 70 pixels,
' then draws an HP bar and an air bar (shown only while air is below 30000). Last come the item
' icons in a row. Images and the font load on the first call.
Imports AgateLib.DisplayLib

Public Module Status
    Public BlackBox As Surface : Public TextSurface As FontSurface
    Public Shoe As Surface : Public Dynamite As Surface : Public BouncingBomb As Surface : Public Glove As Surface
    Public Sub RenderStatus(ByVal YourChar As Hero)
        Dim HPLength As Integer : Dim AirLength As Integer : Dim Pos As Integer = 0
        ' BlackBox being Nothing marks the first call, when all surfaces and the font are loaded
        ' together.
        If BlackBox Is Nothing Then
            BlackBox = New Surface(Application.StartupPath & "\images\black.bmp")
            Shoe = New Surface(Application.StartupPath & "\images\shoe.png")
            TextSurface = New FontSurface("Times", 10, AgateLib.DisplayLib.FontStyle.Bold)
            Dynamite = New Surface(Application.StartupPath & "\images\dynamite.png")
            BouncingBomb = New Surface(Application.StartupPath & "\images\bomb.png")
            Glove = New Surface(Application.StartupPath & "\images\glove.png")
        End If

        ' The extra tile in each direction covers partial tiles at the edges. For example, a width
        ' of 800 with 64-pixel tiles gives j = 0..13.
        For j = 0 To GeneralOperations.MyDisplayWidth \ BlackBox.SurfaceWidth + 1 : For i = 0 To 70 \ BlackBox.SurfaceHeight + 1
                BlackBox.Draw(j * BlackBox.SurfaceWidth, i * BlackBox.SurfaceHeight)
            Next : Next

        ' HP is scaled to a fill width of 0–100 pixels inside a 101-pixel outline. For example, 30
        ' of 40 HP gives 75.
        HPLength = CInt(YourChar.CurrentHP / YourChar.MaxHP * 100)
        AgateLib.DisplayLib.Display.DrawRect(10, 20, 101, 11, AgateLib.Geometry.Color.White)
        AgateLib.DisplayLib.Display.FillRect(11, 21, HPLength, 10, AgateLib.Geometry.Color.Red)
        TextSurface.DrawText(10, 0, "HP")

        ' Air is scaled against 30000, so 15000 fills 50 pixels.
        If YourChar.Air < 30000 Then
            AirLength = CInt(YourChar.Air / 30000 * 100)
            AgateLib.DisplayLib.Display.DrawRect(130, 20, 101, 11, AgateLib.Geometry.Color.White)
            AgateLib.DisplayLib.Display.FillRect(131, 21, AirLength, 10, AgateLib.Geometry.Color.FromArgb(255, 100, 100, 255))
            TextSurface.DrawText(130, 0, "Air")
        End If

        ' Pos counts the icons drawn so far. Each next icon sits 40 pixels further right, with its
        ' count drawn beneath at y 70.
        If YourChar.HasShoe = True Then
            Shoe.Draw(10 + Pos * 40, 40) : Pos += 1
        End If
        If YourChar.DynamiteCount > 0 Then
            ' The selected weapon is drawn fully opaque and the others at half opacity.
            If YourChar.CurrentWeapon = Box.BoxContent.Dynamite Then
                Dynamite.Alpha = 1
            Else
                Dynamite.Alpha = 0.5
            End If
            Dynamite.Draw(10 + Pos * 40, 40)
            TextSurface.DrawText(10 + Pos * 40 + 10, 70, YourChar.DynamiteCount.ToString) : Pos += 1
        End If
        If YourChar.BouncingBombCount > 0 Then
            If YourChar.CurrentWeapon = Box.BoxContent.BounceingBomb Then
                BouncingBomb.Alpha = 1
            Else
                BouncingBomb.Alpha = 0.5
            End If
            BouncingBomb.Draw(10 + Pos * 40, 40)
            TextSurface.DrawText(10 + Pos * 40 + 10, 70, YourChar.BouncingBombCount.ToString) : Pos += 1
        End If
        If YourChar.HasGlove Then
            Glove.Draw(10 + Pos * 40, 40)
            Pos += 1
        End If

    End Sub
End Module
