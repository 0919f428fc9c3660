''' <summary> Home Class: setup and the status drawing
''' </summary>
''' <remarks>Sizes are laid out for a 480-pixel-wide screen and divided by Config.DimScale.</remarks>
Partial Public Class Home

    ''' <summary>
    ''' Builds every bitmap, rectangle, pen and font of the home screen from Config.SettingsOps.
    ''' Home starts at 0,0, the screen shown first.
    ''' </summary>
    Public Sub New(ByVal Screen As Rectangle)
        ' D scales the 480-pixel layout: with D = 2 the 40-pixel top bar becomes CInt(40 / 2) = 20
        ' pixels.
        Dim D As Single = Config.DimScale
        m_Position = New Rectangle(0, 0, Screen.Width, Screen.Height)
        m_DestPosition = m_Position
        m_HomeBmp = New Bitmap(Screen.Width, Screen.Height)

        'Sfondo
        BackHomeColor = GetColor("HomeBackColor")
        ' GetSet gives "" for a name missing from the file, and CBool("") throws, so
        ' HomeShowBackTop and the other Boolean settings must be present.
        ShowBackTop = CBool(GetSet("HomeShowBackTop"))
        RectHomeTopBack = New Rectangle(0, 0, Screen.Width, CInt(40 / D))
        HomeTopBack = Utility.FileToBMP(GfxFile("HomeTop.png"), True, RectHomeTopBack.Width, RectHomeTopBack.Height, Nothing, False)
        Back = New Bitmap(Screen.Width, Screen.Height)
        Using g As Graphics = Graphics.FromImage(Back)
            g.Clear(BackHomeColor)
            ' The background image is stretched to the screen; when FileToBMP gives Nothing, only
            ' the HomeBackColor fill is left.
            Dim BackImm As Bitmap = Utility.FileToBMP(GfxFile(GetSet("HomeBackImage")), True, Screen.Width, Screen.Height, Nothing)
            If BackImm IsNot Nothing Then
                ' Config.ia is shared, so its colour key is set again before each draw: pixels
                ' matching the image's top-left pixel are skipped and the colour already in Back
                ' shows through.
                Config.ia.SetColorKey(BackImm.GetPixel(0, 0), BackImm.GetPixel(0, 0))
                g.DrawImage(BackImm, m_Position, 0, 0, BackImm.Width, BackImm.Height, GraphicsUnit.Pixel, Config.ia)
                Utility.DestroyBmp(BackImm)
            End If
            ' Drawn only when enabled and loaded; it becomes part of the Back bitmap.
            If ShowBackTop AndAlso HomeTopBack IsNot Nothing Then
                Config.ia.SetColorKey(HomeTopBack.GetPixel(0, 0), HomeTopBack.GetPixel(0, 0))
                g.DrawImage(HomeTopBack, RectHomeTopBack, 0, 0, HomeTopBack.Width, HomeTopBack.Height, GraphicsUnit.Pixel, Config.ia)
            End If
        End Using

        'Segnale e batteria, nella riga in alto
        RectSignal = New Rectangle(CInt(4 / D), CInt(4 / D), CInt(260 / D), CInt(32 / D))
        Signal = Utility.FileToBMP(GfxFile("Signal.png"), True, CInt(28 / D), CInt(28 / D), Nothing)
        FntSignal = New Font(Config.FontName, 10, FontStyle.Bold)
        TextSignalColor = New SolidBrush(GetColor("HomeSignalTextColor"))
        ' Right-aligned: it starts 130 from the right edge and is 126 wide, leaving a 4-pixel
        ' margin like RectSignal's left one.
        RectBattery = New Rectangle(Screen.Width - CInt(130 / D), CInt(4 / D), CInt(126 / D), CInt(32 / D))
        Battery = Utility.FileToBMP(GfxFile("Battery.png"), True, CInt(60 / D), CInt(28 / D), Nothing)
        FntBars = New Font(Config.FontName, 10, FontStyle.Bold)
        TextBatteryColor = New SolidBrush(GetColor("HomeBatteryTextColor"))

        'Orologio: Analog, Digital, Both o None
        ShowClocks = GetSet("HomeShowClocks")
        ClockArrowType = GetSet("HomeClockArrowType")
        ClockBackArrow = CBool(GetSet("HomeClockBackArrow"))
        ' Any other ShowClocks value, such as "None" or "", leaves both clock rectangles empty,
        ' and DrawClock then draws no clock.
        Select Case ShowClocks
            ' Centred: on a 480-wide screen with D = 1 the dial starts at (480 - 180) \ 2 = 150.
            Case "Analog" : RectClock = New Rectangle((Screen.Width - CInt(180 / D)) \ 2, CInt(60 / D), CInt(180 / D), CInt(180 / D))
            Case "Digital" : RectClockDigital = New Rectangle(0, CInt(80 / D), Screen.Width, CInt(140 / D))
            Case "Both"
                RectClock = New Rectangle(CInt(20 / D), CInt(60 / D), CInt(180 / D), CInt(180 / D))
                ' With both clocks, the dial spans 20 to 200 and the digital text runs from 210 to
                ' the width minus 10, which is 470 on a 480 screen.
                RectClockDigital = New Rectangle(CInt(210 / D), CInt(80 / D), Screen.Width - CInt(220 / D), CInt(140 / D))
        End Select
        ' Computed even for an empty RectClock, where it is 0,0; DrawClock uses it only when
        ' RectClock is set.
        CenterClock = New Point(RectClock.Left + RectClock.Width \ 2, RectClock.Top + RectClock.Height \ 2)
        ' The dial image is loaded only when an analog clock is shown.
        If Not RectClock.IsEmpty Then BackClock = Utility.FileToBMP(GfxFile("ClockBack.png"), True, RectClock.Width, RectClock.Height, Nothing)
        PenOra = New Pen(GetColor("HomeClockHourColor"), CInt(6 / D))
        PenMin = New Pen(GetColor("HomeClockMinColor"), CInt(4 / D))
        PenSec = New Pen(GetColor("HomeClockSecColor"), CInt(2 / D))
        ClockDigitalDayColor = New SolidBrush(GetColor("HomeClockDayColor"))
        ClockDigitalHourColor = New SolidBrush(GetColor("HomeClockTimeColor"))
        FntDay = New Font(Config.FontName, 12, FontStyle.Bold)
        FntHour = New Font(Config.FontName, 30, FontStyle.Bold)

        'Pulsanti: uno per cella, sotto l'orologio e sopra la barra dei tasti
        NumBtnsXRow = CInt(GetSet("HomeBtnsXRow"))
        ' Twelve home buttons, indexed 0 to 11 in the arrays and 1 to 12 in the setting names.
        ReDim Btns(11) : ReDim BtnsType(11) : ReDim BtnsBmp(11) : ReDim BtnsRect(11) : ReDim BtnsPushed(11)
        Dim IconSize As New Size(CInt(GetSet("IconWidth")), CInt(GetSet("IconHeight")))
        Dim TopBtns As Integer = CInt(260 / D)
        ' The row count is 12 divided by NumBtnsXRow, rounded up: with 4 per row, (11 + 4) \ 4 = 3
        ' rows share the height from TopBtns to Config.MenuRect1.Top. A NumBtnsXRow of 0 makes
        ' this divide by zero.
        Dim Cella As New Size(Screen.Width \ NumBtnsXRow, (Config.MenuRect1.Top - TopBtns) \ ((11 + NumBtnsXRow) \ NumBtnsXRow))
        For count As Integer = 0 To 11
            ' & binds more loosely than +, so count + 1 is added first: count 0 reads
            ' HomeBtn1Type.
            BtnsType(count) = GetSet("HomeBtn" & count + 1 & "Type")
            Btns(count) = BtnsType(count) <> String.Empty
            ' BtnsBmp stays Nothing for a button without an image.
            If Btns(count) AndAlso GetSet("HomeBtn" & count + 1 & "Image") <> String.Empty Then
                BtnsBmp(count) = Utility.FileToBMP(GfxFile(GetSet("HomeBtn" & count + 1 & "Image")), True, IconSize.Width, IconSize.Height, Nothing)
            End If
            ' Each icon is centred in its cell, at column count Mod NumBtnsXRow and row count \
            ' NumBtnsXRow. With 4 per row, a 480 screen and 64-pixel icons, count 5 is at x = 1 *
            ' 120 + 28 = 148 in the second row.
            BtnsRect(count) = New Rectangle((count Mod NumBtnsXRow) * Cella.Width + (Cella.Width - IconSize.Width) \ 2, _
                                            TopBtns + (count \ NumBtnsXRow) * Cella.Height + (Cella.Height - IconSize.Height) \ 2, IconSize.Width, IconSize.Height)
        Next

        'Menu, sopra il tasto Menu
        RectBackMenu = New Rectangle(Screen.Width - CInt(240 / D), Config.MenuRect2.Top - CInt(200 / D), CInt(240 / D), CInt(200 / D))
        ' The items are stacked top to bottom in this order, each a quarter of the menu's height,
        ' which is 50 pixels at D = 1.
        Dim Voci() As String = {"Settings", "Donate", "About", "Exit"}
        Dim RectVoci(3) As Rectangle
        BackMenu = New Bitmap(RectBackMenu.Width, RectBackMenu.Height)
        Using g As Graphics = Graphics.FromImage(BackMenu)
            Dim MenuImm As Bitmap = Utility.FileToBMP(GfxFile("HomeMenu.png"), True, BackMenu.Width, BackMenu.Height, Nothing, False)
            g.DrawImage(MenuImm, 0, 0)
            Utility.DestroyBmp(MenuImm)
            Dim FntMenu As New Font(Config.FontName, 12, FontStyle.Bold)
            For i As Integer = 0 To 3
                Dim RectVoce As New Rectangle(0, i * BackMenu.Height \ 4, BackMenu.Width, BackMenu.Height \ 4)
                Utility.WriteShadowText(g, Voci(i), FntMenu, Config.brsWhite, Config.brsBlack, RectVoce, 0, CInt(2 / D), "Center", "Center")
                ' The text is drawn in BackMenu's own coordinates; the rectangle is then moved so
                ' that RectSettings and the others are in screen coordinates.
                RectVoce.Offset(RectBackMenu.Location)
                RectVoci(i) = RectVoce
            Next
        End Using
        RectSettings = RectVoci(0) : RectDonate = RectVoci(1) : RectAbout = RectVoci(2) : RectExit = RectVoci(3)
    End Sub

    Private Function GetSet(ByVal Name As String) As String
        Return Config.SettingsOps.GetSetting(Name)
    End Function
    Private Function GetColor(ByVal Name As String) As Color
        ' Colours are stored as the signed ARGB Integer in text, so "-16777216" gives opaque
        ' black. A missing name gives "", which CInt cannot convert.
        Return Color.FromArgb(CInt(Config.SettingsOps.GetSetting(Name)))
    End Function
    Private Function GfxFile(ByVal FileName As String) As String
        ' Image names in the settings are relative to Config.DirGfx.
        Return IO.Path.Combine(Config.DirGfx, FileName)
    End Function

    ''' <summary>
    ''' The battery image at the right of RectBattery, one charge bar for every 20% of charge
    ''' begun, and the level as text on its left.
    ''' </summary>
    Private Sub DrawBattery(ByRef g As Graphics)
        Dim Livello As Integer = Microsoft.WindowsMobile.Status.SystemState.PowerBatteryStrength
        Dim D As Single = Config.DimScale
        Dim RectImm As New Rectangle(RectBattery.Right - Battery.Width, RectBattery.Top + (RectBattery.Height - Battery.Height) \ 2, Battery.Width, Battery.Height)
        Config.ia.SetColorKey(Battery.GetPixel(0, 0), Battery.GetPixel(0, 0))
        g.DrawImage(Battery, RectImm, 0, 0, Battery.Width, Battery.Height, GraphicsUnit.Pixel, Config.ia)

        ' Each begun 20% counts as a bar: levels 1 to 20 give 1, 21 gives 2, 100 gives 5 and 0
        ' gives none.
        BatteryChargeTac = (Livello + 19) \ 20
        ' Five bars share the image width less 12/D. With a 60-wide image and D = 1, CInt(48 / 5)
        ' = 10, so each bar is filled 8 wide with a 2-pixel gap, starting 3 in.
        Dim LargTac As Integer = CInt((RectImm.Width - 12 / D) / 5)
        For i As Integer = 0 To BatteryChargeTac - 1
            g.FillRectangle(TextBatteryColor, CInt(RectImm.Left + 3 / D + i * LargTac), CInt(RectImm.Top + 6 / D), LargTac - CInt(2 / D), CInt(RectImm.Height - 12 / D))
        Next

        TextBattery = Livello & "%"
        ' The percentage is right-aligned in the part of RectBattery to the left of the image, 4/D
        ' away from it.
        Utility.WriteShadowText(g, TextBattery, FntBars, TextBatteryColor, Config.brsBlack, New Rectangle(RectBattery.Left, RectBattery.Top, RectBattery.Width - Battery.Width - CInt(4 / D), RectBattery.Height), 0, CInt(1 / D), "Right", "Center")
    End Sub

    ''' <summary>
    ''' The signal image at the left of RectSignal, five bars of growing height lit for every 20%
    ''' of strength begun, and the operator's name after them.
    ''' </summary>
    Private Sub DrawSignal(ByRef g As Graphics)
        Dim Potenza As Integer = Microsoft.WindowsMobile.Status.SystemState.PhoneSignalStrength
        Dim D As Single = Config.DimScale
        Dim RectImm As New Rectangle(RectSignal.Left, RectSignal.Top + (RectSignal.Height - Signal.Height) \ 2, Signal.Width, Signal.Height)
        Config.ia.SetColorKey(Signal.GetPixel(0, 0), Signal.GetPixel(0, 0))
        g.DrawImage(Signal, RectImm, 0, 0, Signal.Width, Signal.Height, GraphicsUnit.Pixel, Config.ia)

        ' Lit bars count each begun 20% of strength, as in DrawBattery; the remaining bars are
        ' drawn as outlines.
        Dim Tacche As Integer = (Potenza + 19) \ 20
        Dim LargTac As Integer = CInt(6 / D)
        For i As Integer = 0 To 4
            ' Heights grow by fifths of the image height: with a 28-high image they are 6, 11, 17,
            ' 22 and 28.
            Dim AltTac As Integer = CInt((i + 1) * RectImm.Height / 5)
            Dim RectTac As New Rectangle(RectImm.Right + CInt(2 / D) + i * (LargTac + CInt(2 / D)), RectImm.Bottom - AltTac, LargTac, AltTac)
            If i < Tacche Then
                g.FillRectangle(TextSignalColor, RectTac)
            Else
                ' Subtracting 1 from the width and height makes the outline cover the same pixels
                ' as a filled bar.
                g.DrawRectangle(New Pen(TextSignalColor.Color), RectTac.X, RectTac.Y, RectTac.Width - 1, RectTac.Height - 1)
            End If
        Next

        TextSignal = GetOperatorName()
        ' With D = 1 the text starts at RectImm.Right + 4 + 5 * 8, which is 4 pixels past the
        ' right edge of the last bar.
        Dim XTesto As Integer = RectImm.Right + CInt(4 / D) + 5 * (LargTac + CInt(2 / D))
        Utility.WriteShadowText(g, TextSignal, FntSignal, TextSignalColor, Config.brsBlack, New Rectangle(XTesto, RectSignal.Top, RectSignal.Right - XTesto, RectSignal.Height), 0, CInt(1 / D), "Left", "Center")
    End Sub

    ''' <summary>
    ''' The analog clock in RectClock and the day and time in RectClockDigital, each when its
    ''' rectangle is set. The hour hand moves on between the hours, one step every 12 minutes.
    ''' </summary>
    Private Sub DrawClock(ByRef g As Graphics)
        ' Now is read once so that the hands and the digital text show the same instant.
        Dim Ora As Date = Now
        Dim D As Single = Config.DimScale
        If Not RectClock.IsEmpty Then
            If BackClock IsNot Nothing Then
                Config.ia.SetColorKey(BackClock.GetPixel(0, 0), BackClock.GetPixel(0, 0))
                g.DrawImage(BackClock, RectClock, 0, 0, BackClock.Width, BackClock.Height, GraphicsUnit.Pixel, Config.ia)
            End If
            ' The hands reach 55%, 80% and 90% of the radius for hours, minutes and seconds.
            Dim Raggio As Integer = RectClock.Width \ 2
            ' The hour is placed on the 60-step dial: at 3:45 it is 3 * 5 + 45 \ 12 = 18.
            Dim GradoOra As Integer = CalcolaOrario((Ora.Hour Mod 12) * 5 + Ora.Minute \ 12, 60)
            Dim GradoMin As Integer = CalcolaOrario(Ora.Minute, 60)
            Dim GradoSec As Integer = CalcolaOrario(Ora.Second, 60)
            ' Only "Arrow" gives filled hour and minute arrows; any other value draws lines. The
            ' second hand is always a line.
            If ClockArrowType = "Arrow" Then
                g.FillPolygon(New SolidBrush(PenOra.Color), CreateClockArrow(CenterClock, CInt(Raggio * 0.55), CInt(8 / D), GradoOra, ClockBackArrow))
                g.FillPolygon(New SolidBrush(PenMin.Color), CreateClockArrow(CenterClock, CInt(Raggio * 0.8), CInt(6 / D), GradoMin, ClockBackArrow))
            Else
                g.DrawLine(PenOra, CenterClock, PosXY(CenterClock, CInt(Raggio * 0.55), GradoOra))
                g.DrawLine(PenMin, CenterClock, PosXY(CenterClock, CInt(Raggio * 0.8), GradoMin))
            End If
            g.DrawLine(PenSec, CenterClock, PosXY(CenterClock, CInt(Raggio * 0.9), GradoSec))
        End If
        If Not RectClockDigital.IsEmpty Then
            ' The top third holds the day and the rest holds the time.
            Dim RectGiorno As New Rectangle(RectClockDigital.Left, RectClockDigital.Top, RectClockDigital.Width, RectClockDigital.Height \ 3)
            Dim RectOra As New Rectangle(RectClockDigital.Left, RectGiorno.Bottom, RectClockDigital.Width, RectClockDigital.Height - RectGiorno.Height)
            Utility.WriteShadowText(g, Utility.ToFirstUpper(Format(Ora, "dddd d MMMM")), FntDay, ClockDigitalDayColor, Config.brsBlack, RectGiorno, 0, CInt(2 / D), "Center", "Center")
            ' HH gives a 24-hour time.
            Utility.WriteShadowText(g, Format(Ora, "HH:mm"), FntHour, ClockDigitalHourColor, Config.brsBlack, RectOra, 0, CInt(2 / D), "Center", "Center")
        End If
    End Sub

End Class
