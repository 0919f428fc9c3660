''' <summary>
''' The Home page: its buttons, status taps, badges, clock and menu.
''' </summary>
Public Class HomeTests
    Inherits TestApp

    <Fact>
    Public Sub TapStartsButtonLinkOrWithMissedCallsTheMissedCallsLink()
        ' The asserts expect the Mark text to be the started script's path, then a space and its
        ' arguments.
        jalveTo.Config.SettingsOps.SetSetting("HomeBtn1Link", Script("button"))
        jalveTo.Config.SettingsOps.SetSetting("HomeBtn1LinkArgs", "uno due")
        jalveTo.Config.SettingsOps.SetSetting("HomePhoneMissLink", Script("missed"))
        ' Taps use 480x640 coordinates, and this one hits the first Home button.
        Tap(60, 316)
        Assert.Equal(IO.Path.Combine(Dir, "button") & " uno due", MarkText())

        ' Deleted so that the second assert sees only the second start.
        IO.File.Delete(Mark)
        ' With missed calls the same button starts HomePhoneMissLink, and its Mark shows no
        ' arguments.
        SetState("PhoneMissedCalls", 2)
        Tap(60, 316)
        Assert.Equal(IO.Path.Combine(Dir, "missed"), MarkText())
    End Sub

    <Fact>
    Public Sub ButtonWithOpenAnimationOnlySetsTheLink()
        Dim Link As String = Script("sms")
        jalveTo.Config.SettingsOps.SetSetting("HomeBtn2Link", Link)
        jalveTo.Config.SettingsOps.SetSetting("HomeBtn2LinkArgs", "x")
        jalveTo.Config.SettingsOps.SetSetting("HomeBtn2OpenAnim", "True")
        jalveTo.Config.SettingsOps.SetSetting("HomeBtn2OpenAnimColor", Color.Red.ToArgb)
        ' With OpenAnim the tap only records the link. No tick runs here, so nothing is started
        ' and no Mark exists.
        Tap(180, 316)
        Assert.True(jalveTo.Config.OpenAnim)
        Assert.Equal(Link, jalveTo.Config.Link)
        Assert.Equal("x", jalveTo.Config.LinkArgs)
        Assert.Equal(Color.Red.ToArgb, jalveTo.Config.OpenAnimColor.Color.ToArgb)
        Assert.False(IO.File.Exists(Mark))
        ' Config is shared, so a leftover OpenAnim would freeze the window's ticks in later tests.
        jalveTo.Config.OpenAnim = False
    End Sub

    <Fact>
    Public Sub StatusTapsOpenTheirControlPanelApplets()
        Script("ctlpnl")
        ' The Unix ':' separator puts Dir first on PATH, so the ctlpnl script is the one found.
        Environment.SetEnvironmentVariable("PATH", Dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' Each entry gives the tap x, the tap y and the expected ctlpnl arguments.
        For Each Applet As String() In {New String() {"100", "20", "cplmain.cpl,20,2"}, New String() {"450", "20", "cplmain.cpl,3"}, New String() {"110", "150", "cplmain.cpl,16"}}
            IO.File.Delete(Mark)
            Tap(Applet(0), Applet(1))
            Assert.Equal(IO.Path.Combine(Dir, "ctlpnl") & " " & Applet(2), MarkText())
        Next
    End Sub

    <Fact>
    Public Sub BadgesShowThePhoneCounts()
        SetState("MessagingSmsUnread", 3)
        SetState("MessagingTotalEmailUnread", 12)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\System\State\Appointments\List", "Count", 2)
        Window.HomePage.DrawBmp()
        Dim Rects() As Rectangle = Field(Window.HomePage, "BtnsRect")
        ' Reference colours are sampled from the small and the wide badge bitmaps.
        Dim Little As Color = jalveTo.Config.NotifyLittleBmp.GetPixel(12, 12)
        Dim Big As Color = jalveTo.Config.NotifyBigBmp.GetPixel(6, 12)
        ' The badge hangs over the top-right corner: a point on its left, clear of the count.
        Dim Badge = Function(i As Integer, w As Integer) Window.HomePage.HomeBmp.GetPixel(Rects(i).Right - w + 4, Rects(i).Top - 6 + 12)
        ' The asserts expect the small badge on buttons 1 and 5, the wide one on button 3 and none
        ' on button 2.
        Assert.Equal(Little, Badge(1, 17))
        Assert.Equal(Big, Badge(3, 30))
        Assert.Equal(Little, Badge(5, 17))
        Assert.NotEqual(Little, Badge(2, 17))
    End Sub

    <Fact>
    Public Sub ClockHandsPointAtTheTime()
        jalveTo.Config.SettingsOps.SetSetting("HomeClockArrowType", "Line")
        jalveTo.Config.SettingsOps.SetSetting("HomeClockMinColor", Color.Lime.ToArgb)
        jalveTo.Config.SettingsOps.SetSetting("HomeClockSecColor", Color.Blue.ToArgb)
        ' A separate Home is drawn and then disposed, leaving the window's panels untouched.
        Dim h As New jalveTo.Home(New Rectangle(0, 0, 480, 640))
        Dim Ora As Date
        Do
            Ora = Now
            h.DrawBmp()
        Loop Until Ora.Second = Now.Second AndAlso Ora.Second <> Ora.Minute
        ' The dial is RectClock (20, 60, 180, 180); 0 minutes points up, 15 right.
        Dim Hand = Function(Valore As Integer, Colore As Color) As Boolean
                       ' Degrees are value*6-90, so 0 points up in y-down screen coordinates. For
                       ' example, 15 gives 0 radians and P = (173,150), 63 pixels right of the
                       ' dial centre (110,150).
                       Dim Rad As Double = (Valore * 6 - 90) * Math.PI / 180
                       Dim P As New Point(110 + CInt(Math.Cos(Rad) * 63), 150 + CInt(Math.Sin(Rad) * 63))
                       ' A 3x3 neighbourhood tolerates rounding of the hand's end point.
                       For dx As Integer = -1 To 1
                           For dy As Integer = -1 To 1
                               If h.HomeBmp.GetPixel(P.X + dx, P.Y + dy).ToArgb = Colore.ToArgb Then Return True
                           Next
                       Next
                       Return False
                   End Function
        Assert.True(Hand(Ora.Minute, Color.Lime))
        Assert.True(Hand(Ora.Second, Color.Blue))
        ' No lime opposite the minute hand shows that the hand is drawn from the centre outward
        ' only.
        Assert.False(Hand((Ora.Minute + 30) Mod 60, Color.Lime))
        h.Dispose()
    End Sub

    <Fact>
    Public Sub MenuKeyOpensTheMenuAnItemRunsATapOutsideCloses()
        ' The right soft key at (360,620) opens the Home menu.
        Tap(360, 620)
        Assert.True(Window.HomePage.ShowMenu)
        Tap(360, 475)
        Assert.False(Window.HomePage.ShowMenu)
        Assert.True(jalveTo.Config.OpenAnim)
        Assert.StartsWith("https://www.paypal.com/", jalveTo.Config.Link)
        jalveTo.Config.OpenAnim = False

        Tap(360, 620)
        ' A tap outside the menu closes it without running an item.
        Tap(100, 300)
        Assert.False(Window.HomePage.ShowMenu)
    End Sub

    <Fact>
    Public Sub SettingsOkReloadsThePanelsWithTheNewValues()
        ' The handler edits two rows of the Configurator's grid and clicks OK once that form is
        ' shown.
        WhenShown("Configurator",
            Sub(f As drateTix2Library.Configurator)
                For Each r As DataGridViewRow In f.dgvSettings.Rows
                    If r.Cells(0).Value = "HomeShowBackTop" Then r.Cells(1).Value = "False"
                    If r.Cells(0).Value = "HomeBackColor" Then r.Cells(1).Value = Color.Red.ToArgb.ToString
                Next
                f.mnuOk.PerformClick()
            End Sub)
        ' After OK the window reloads, so the redraw uses the new values: the top band is hidden
        ' and the background at (300,2) is red.
        Tap(360, 620) : Tap(360, 425)
        Window.HomePage.DrawBmp()
        Assert.Equal(Color.Red.ToArgb, Window.HomePage.HomeBmp.GetPixel(300, 2).ToArgb)
        Assert.Equal("False", New drateTix2Library.Settings(IO.Path.Combine(AppDir, "Settings.xml")).GetSetting("HomeShowBackTop"))
    End Sub
    <Fact>
    Public Sub AboutTapsOnTheDonateAndTheExitAreas()
        ' The About form is given 20 cycles of 40 ms to finish fading in, then OnClick is invoked
        ' with the cursor first at (240,500) and then at (440,40).
        WhenShown("About", Sub(f As Form)
                               ' Taps count once the fade-in is over.
                               For i As Integer = 1 To 20
                                   Application.DoEvents() : Threading.Thread.Sleep(40)
                               Next
                               For Each Punto As Point In {New Point(240, 500), New Point(440, 40)}
                                   Cursor.Position = Punto
                                   GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {EventArgs.Empty})
                               Next
                           End Sub)
        ' Cleared so the assert sees only the link set from the About form.
        jalveTo.Config.Link = String.Empty
        Tap(360, 620) : Tap(360, 525)
        Assert.StartsWith("https://www.paypal.com/", jalveTo.Config.Link)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is jalveTo.About)
        ' Reset because Config is shared with later tests.
        jalveTo.Config.OpenAnim = False
    End Sub
End Class
