#Region "Utility Classes"

''' <summary> Home Class
''' </summary>
''' <remarks></remarks>
Partial Public Class Home : Implements IDisposable
    Private BackHomeColor As Color

    'Home Riga TOP
    Private ShowBackTop As Boolean
    Private HomeTopBack As Bitmap
    Private RectHomeTopBack As Rectangle

    'Home
    Private Back As Bitmap

    'Home Clock
    Private ShowClocks As String
    Private BackClock As Bitmap
    Private RectClock As Rectangle
    Private RectClockDigital As Rectangle
    Private ClockArrowType As String
    Private ClockBackArrow As Boolean
    '
    Private CenterClock As Point
    Private PenSec As Pen
    Private PenMin As Pen
    Private PenOra As Pen
    Private ClockDigitalDayColor As SolidBrush
    Private ClockDigitalHourColor As SolidBrush
    Private FntDay As Font
    Private FntHour As Font

    ''' <summary> Home Battery Status Object
    ''' </summary>
    ''' <remarks></remarks>
    'Carica batterie
    Private Battery As Bitmap
    Private BatteryChargeTac As Integer
    Private RectBattery As Rectangle
    Private TextBattery As String
    Private TextBatteryColor As SolidBrush
    '
    ''' <summary> Home Signal Strength Object
    ''' </summary>
    ''' <remarks></remarks>
    'Potenza segnale
    Private Signal As Bitmap
    Private RectSignal As Rectangle
    Private FntSignal As Font
    Private TextSignal As String
    Private TextSignalColor As SolidBrush
    Private FntBars As Font

    'icons
    Private NumBtnsXRow As Integer
    ''' <summary>
    ''' Btns, BtnsType, BtnsBmp, BtnsRect and BtnsPushed are parallel arrays indexed by button slot.
    ''' Draw and the mouse handlers walk slots 0 to 11, so each array needs at least 12 entries.
    ''' </summary>
    Private Btns() As Boolean
    Private BtnsType() As String
    Private BtnsBmp() As Bitmap
    Private BtnsRect() As Rectangle
    Private BtnsPushed() As Boolean

    ''' <summary>
    ''' MouseUp ignores taps unless this offset is (0, 0), and Draw pauses briefly when its X is 0.
    ''' </summary>
    Private m_Position As Rectangle
    Private m_DestPosition As Rectangle
    Private m_HomeBmp As Bitmap

    'Menu
    Public ShowMenu As Boolean
    Private BackMenu As Bitmap
    Private RectBackMenu As Rectangle
    Private RectSettings As Rectangle
    Private RectDonate As Rectangle
    Private RectAbout As Rectangle
    Private RectExit As Rectangle
    Private RectSelMenu As Rectangle

    'Public Property
    Property Position() As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal Value As Rectangle)
            m_Position = Value
        End Set
    End Property
    Property DestPosition() As Rectangle
        Get
            Return m_DestPosition
        End Get
        Set(ByVal Value As Rectangle)
            m_DestPosition = Value
        End Set
    End Property
    Property HomeBmp() As Bitmap
        Get
            Return m_HomeBmp
        End Get
        Set(ByVal Value As Bitmap)
            m_HomeBmp = Value
        End Set
    End Property

    ''' <summary>
    ''' Frees the background, clock, battery, signal, menu and home bitmaps and each button icon,
    ''' then resets both position rectangles to empty.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        Utility.DestroyBmp(HomeTopBack)
        Utility.DestroyBmp(Back)
        Utility.DestroyBmp(BackClock)
        Utility.DestroyBmp(Battery)
        Utility.DestroyBmp(Signal)
        For count As Integer = 0 To BtnsBmp.Length - 1
            Utility.DestroyBmp(BtnsBmp(count))
        Next

        Utility.DestroyBmp(m_HomeBmp)
        Utility.DestroyBmp(BackMenu)

        m_Position = Nothing
        m_DestPosition = Nothing
    End Sub

    ''' <summary> Home Draw Function
    ''' </summary>
    ''' <remarks></remarks>
    Sub Draw(ByRef g As Graphics)
        ' Layers are painted in order over Back: battery, signal, clock, icons, then the menu on
        ' top.
        g.DrawImage(Back, 0, 0)

        'Carica batteria phone
        DrawBattery(g)

        'Potenza segnale
        DrawSignal(g)

        'Clock & data
        DrawClock(g)

        ' When the page sits at X = 0 and the start info text is off, every such frame takes an
        ' extra 25 ms.
        If m_Position.X = 0 And Config.InfoStartTextShow = False Then Threading.Thread.Sleep(25)

        'Icons
        For count As Integer = 0 To 11
            If Btns(count) Then
                Dim rect As Rectangle = BtnsRect(count)
                Dim SmallIcons As Boolean = False
                ' A pressed icon is shrunk by 10% on each side, so a 100 x 100 rectangle becomes
                ' 80 x 80 around the same centre. This is skipped while the menu is open, and the
                ' notification badge uses the shrunken rectangle too.
                If Config.PushIcons = True AndAlso Not ShowMenu AndAlso BtnsPushed(count) Then  'Iconcine premuto
                    rect.Inflate(CInt(-rect.Width * 0.1), CInt(-rect.Height * 0.1))
                    SmallIcons = True
                End If
                If BtnsBmp(count) IsNot Nothing Then
                    ' The icon's top-left pixel becomes the transparent colour key. Config.ia is
                    ' shared, so the key is reset before each image drawn with it.
                    Config.ia.SetColorKey(BtnsBmp(count).GetPixel(0, 0), BtnsBmp(count).GetPixel(0, 0))

                    g.DrawImage(BtnsBmp(count), rect, 0, 0, BtnsBmp(count).Width, BtnsBmp(count).Height, GraphicsUnit.Pixel, Config.ia)
                End If

                'notify (numero di chiamate/mail/sms perse ecc...)
                Utility.DrawNotify(g, BtnsType(count), rect, SmallIcons)
            End If
        Next count

        'Menu aperto
        If ShowMenu Then
            Config.ia.SetColorKey(BackMenu.GetPixel(0, 0), BackMenu.GetPixel(0, 0))
            g.DrawImage(BackMenu, RectBackMenu, 0, 0, BackMenu.Width, BackMenu.Height, GraphicsUnit.Pixel, Config.ia)
            If RectSelMenu.IsEmpty = False Then
                Using PenSel As New Pen(Color.White, 2)
                    g.DrawRectangle(PenSel, RectSelMenu)
                End Using
            End If
        End If
    End Sub

    Sub DrawBmp()
        ' Requires m_HomeBmp to already hold a bitmap. MouseUp calls this to capture the current
        ' page before an opening animation.
        Using g As Graphics = Graphics.FromImage(m_HomeBmp)
            Draw(g)
        End Using
    End Sub

    Sub KeyDown(ByVal KeyCode As Keys)
        If KeyCode = Keys.Up Then
        End If
        If KeyCode = Keys.Down Then
        End If
        If KeyCode = Keys.Left Then
        End If
        If KeyCode = Keys.Right Then
        End If
        If KeyCode = Keys.Enter Then
        End If
    End Sub

    ''' <summary>
    ''' Returns the operator name in upper case, or an empty string when none is reported.
    ''' </summary>
    Function GetOperatorName() As String
        Dim Nome As String = String.Empty
        If Microsoft.WindowsMobile.Status.SystemState.PhoneOperatorName <> String.Empty Then Nome = Microsoft.WindowsMobile.Status.SystemState.PhoneOperatorName.ToUpper
        Return Nome
    End Function

    ''' <summary>
    ''' Converts an angle and radius into a screen point. Screen Y grows downward, so larger angles
    ''' turn clockwise; for example, radius 10 at 90 degrees lands 10 pixels below the centre.
    ''' </summary>
    Private Function PosXY(ByVal Centro As Point, ByVal raggio As Integer, ByVal grado As Integer) As Point
        Dim X As Integer = CInt(Math.Cos(DegreeToRadian(grado)) * raggio)
        Dim Y As Integer = CInt(Math.Sin(DegreeToRadian(grado)) * raggio)
        Dim tmp As Point = New Point(Centro.X + X, Centro.Y + Y)
        Return tmp
    End Function

    Private Function RadianToDegree(ByVal radian As Double) As Double
        Return 180.0 / Math.PI * radian
    End Function

    Private Function DegreeToRadian(ByVal degree As Double) As Double
        Return Math.PI / 180.0F * degree
    End Function

    ''' <summary>
    ''' Maps a clock value to a hand angle with 0 at the top by subtracting a quarter of the range,
    ''' wrapping, and scaling to 360. For minute 0 of 60: 0 - 15 = -15, which wraps to 45 and gives
    ''' 270 degrees, straight up in PosXY. Minute 15 gives 0 degrees, pointing right.
    ''' </summary>
    Private Function CalcolaOrario(ByVal NumOrario As Integer, ByVal Divis As Integer) As Integer
        Dim tmpOrario As Integer = NumOrario - Divis \ 4
        If tmpOrario < 0 Then
            tmpOrario = Divis - Math.Abs(tmpOrario)
        ElseIf tmpOrario > Divis Then
            tmpOrario = 0 + (tmpOrario - Divis)
        End If
        Return (tmpOrario * 360) \ Divis
    End Function

    ''' <summary>
    ''' Without BackArrow the hand is a triangle with a base LargArrow to each side of the centre
    ''' and a tip LungArrow out. With BackArrow a tail a fifth of the length sits behind the centre;
    ''' it is listed at +180 and -180 degrees, which is the same point, so the outline closes.
    ''' </summary>
    Private Function CreateClockArrow(ByVal Center As Point, ByVal LungArrow As Integer, ByVal LargArrow As Integer, ByVal Degree As Integer, ByVal BackArrow As Boolean) As Point()
        Dim tmp() As Point
        If BackArrow Then
            ReDim tmp(4)
            tmp(0) = PosXY(Center, CInt(LungArrow / 5), Degree + 180)
            tmp(1) = PosXY(Center, LargArrow, Degree - 90)
            tmp(2) = PosXY(Center, LungArrow, Degree)
            tmp(3) = PosXY(Center, LargArrow, Degree + 90)
            tmp(4) = PosXY(Center, CInt(LungArrow / 5), Degree - 180)
        Else
            ReDim tmp(2)
            tmp(0) = PosXY(Center, LargArrow, Degree - 90)
            tmp(1) = PosXY(Center, LungArrow, Degree)
            tmp(2) = PosXY(Center, LargArrow, Degree + 90)
        End If
        Return tmp
    End Function

    Public Sub DisableButtons()
        For count As Integer = 0 To 11
            BtnsPushed(count) = False
        Next count
    End Sub

    ''' <summary>
    ''' Every lookup first clears all pressed flags, then returns the lowest enabled slot containing
    ''' the point, or -1. Callers re-mark only that slot.
    ''' </summary>
    Private Function GetOverButton(ByVal PosMouse As Point) As Integer
        DisableButtons()
        For count As Integer = 0 To 11
            If Btns(count) Then
                If BtnsRect(count).Contains(PosMouse) Then Return count
            End If
        Next count
        Return -1
    End Function

    Sub MouseDown(ByVal MousePos As Point) 'Point mousedown
        Dim idx As Integer = GetOverButton(MousePos)
        If idx >= 0 Then BtnsPushed(idx) = True
    End Sub

    ''' <summary>
    ''' While the menu is open, the highlight follows the pointer across the four entries, with the
    ''' later test winning on overlap, and no icon stays pressed.
    ''' </summary>
    Sub MouseMove(ByVal MousePos As Point) 'Point mousemove
        Dim idx As Integer = GetOverButton(MousePos)

        If ShowMenu Then 'Menu disegnato?
            RectSelMenu = Nothing
            If RectSettings.Contains(MousePos) Then RectSelMenu = RectSettings
            If RectDonate.Contains(MousePos) Then RectSelMenu = RectDonate
            If RectAbout.Contains(MousePos) Then RectSelMenu = RectAbout
            If RectExit.Contains(MousePos) Then RectSelMenu = RectExit
        Else
            If idx >= 0 Then BtnsPushed(idx) = True
        End If

    End Sub

    ''' <summary>
    ''' GetOverButton runs before the position check, so pressed icons are cleared even when the tap
    ''' is ignored.
    ''' </summary>
    Sub MouseUp(ByVal MousePos As Point)
        Dim idx As Integer = GetOverButton(MousePos)

        If m_Position.X <> 0 Or m_Position.Y <> 0 Then
            Exit Sub
        End If

        If ShowMenu Then 'Menu disegnato?
            RectSelMenu = Nothing
            ' A tap on an entry runs it, closes the menu and clears Config.MenuPushed2. A tap in
            ' empty menu space leaves the menu open, and a tap outside only closes it.
            If RectBackMenu.Contains(MousePos) Then
                If RectSettings.Contains(MousePos) Then
                    Utility.OpenSettings()
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf RectDonate.Contains(MousePos) Then
                    Utility.Donate()
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf RectAbout.Contains(MousePos) Then
                    Utility.ShowAbout()
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf RectExit.Contains(MousePos) Then
                    drateTix.Close()
                    ShowMenu = False
                    Config.MenuPushed2 = False
                End If

            Else
                ShowMenu = False
                Config.MenuPushed2 = False
            End If
        Else

            ' Only the first matching test acts, so a pending menu request wins over every hotspot
            ' and icon.
            If Config.MenuPushed2 Then
                ShowMenu = True
            ElseIf RectSignal.Contains(MousePos) Then
                Utility.StartProgram("ctlpnl", "cplmain.cpl,20,2")
            ElseIf RectBattery.Contains(MousePos) Then
                Utility.StartProgram("ctlpnl", "cplmain.cpl,3")
            ElseIf (Not RectClock.IsEmpty AndAlso RectClock.Contains(MousePos)) Or ((Not RectClockDigital.IsEmpty AndAlso RectClockDigital.Contains(MousePos))) Then
                Utility.StartProgram("ctlpnl", "cplmain.cpl,16")
            ElseIf idx >= 0 AndAlso Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "Link") <> String.Empty Then
                'Button
                If Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "OpenAnim") Then
                    ' Setting keys are 1-based, so slot 0 reads HomeBtn1Link. With the animation
                    ' enabled, the page is captured and the target, arguments and colour are
                    ' stored in Config instead of the program being started here.
                    DrawBmp()
                    Config.OpenAnim = True
                    ' A Phone icon with missed calls opens HomePhoneMissLink with no arguments,
                    ' and the direct-launch branch below follows the same rule.
                    If BtnsType(idx) = "Phone" AndAlso Microsoft.WindowsMobile.Status.SystemState.PhoneMissedCalls > 0 Then
                        Config.Link = Config.SettingsOps.GetSetting("HomePhoneMissLink")
                        Config.LinkArgs = String.Empty
                    Else
                        Config.Link = Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "Link")
                        Config.LinkArgs = Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "LinkArgs")
                    End If
                    ' The colour setting is stored as a packed ARGB integer, so CInt throws if it
                    ' is not numeric.
                    Config.OpenAnimColor = New SolidBrush(Color.FromArgb(CInt(Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "OpenAnimColor"))))
                Else
                    If BtnsType(idx) = "Phone" AndAlso Microsoft.WindowsMobile.Status.SystemState.PhoneMissedCalls > 0 Then
                        Utility.StartProgram(Config.SettingsOps.GetSetting("HomePhoneMissLink"), "")
                    Else
                        Utility.StartProgram(Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "Link"), Config.SettingsOps.GetSetting("HomeBtn" & idx + 1 & "LinkArgs"))
                    End If
                End If
            End If
        End If
    End Sub
End Class
#End Region
