''' <summary>
''' The main window. It holds the Home and Icons panels, and the ScrollList while icons are being
''' added, slides each panel's Position toward its DestPosition, draws them with the soft-key bar
''' and plays the open animation.
''' </summary>
Public Class drateTix
    ''' <summary>
    ''' Off-screen bitmap the size of the screen: every frame is composed here and then copied to
    ''' the window in one DrawImage, so the screen never shows a half-drawn frame. It is recreated
    ''' on each LoadiAldato.
    ''' </summary>
    Private gOff As Bitmap
    ''' <summary>
    ''' A 40 ms tick, about 25 frames a second, drives every slide and the open animation.
    ''' </summary>
    Private WithEvents tmr As Timer
    ''' <summary>
    ''' The whole primary screen at origin (0,0). The panels' destinations are whole-screen
    ''' rectangles offset by its width, and a panel is redrawn only while it intersects this
    ''' rectangle.
    ''' </summary>
    Private ScreenRect As Rectangle
    ''' <summary>
    ''' Empty means the open animation has not started. Each tick grows it until it covers
    ''' ScreenRect, and it is reset to Empty afterwards.
    ''' </summary>
    Private AnimRect As Rectangle

    Public HomePage As Home
    Public IconsPage As Icons
    ''' <summary>
    ''' Nothing whenever the picker is neither open nor sliding out, so every use below checks it
    ''' first.
    ''' </summary>
    Public AddList As ScrollList

    ''' <summary>
    ''' The default instance is the running window, so drateTix.Close() and drateTix.LoadiAldato
    ''' called from the panels reach it.
    ''' </summary>
    Public Shared Sub Main()
        ' My.Forms.drateTix is the default instance, so Shared references to drateTix elsewhere
        ' reach this same running window.
        Application.Run(My.Forms.drateTix)
    End Sub

    ''' <summary>
    ''' Sets the Config values, loads the settings file beside the exe, and builds the panels
    ''' anew. It runs on Load and again after Settings.
    ''' </summary>
    Public Sub LoadiAldato(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Set first, because DimScale, the soft-key rectangles and gOff are all derived from its
        ' size.
        ScreenRect = New Rectangle(0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)

        Config.DirProgram = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Config.DirGfx = IO.Path.Combine(Config.DirProgram, "gfx")
        Config.DirIconsCache = IO.Path.Combine(Config.DirProgram, "IconsCache")
        ' ToString(3) keeps major.minor.build and drops the revision.
        Config.VersionProgram = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(3)
        ' The layout is drawn for a 480-pixel-wide screen: on a 240-pixel one every size is halved.
        Config.DimScale = 480.0F / ScreenRect.Width
        Config.ia = New Imaging.ImageAttributes

        Config.brsBlack = New SolidBrush(Color.Black)
        Config.brsWhite = New SolidBrush(Color.White)
        Config.brsGray = New SolidBrush(Color.Gray)
        Config.brsLavender = New SolidBrush(Color.Lavender)
        Config.brsGreenYellow = New SolidBrush(Color.GreenYellow)
        Config.brsSteelBlue = New SolidBrush(Color.SteelBlue)

        ' The settings must be loaded before any GetSetting call below.
        Config.SettingsOps = New drateTix2Library.Settings(IO.Path.Combine(Config.DirProgram, "Settings.xml"))
        Config.FontName = SettingsOps.GetSetting("FontName")
        ' The setting is in 480-pixel units and is scaled to the real screen. For example, a
        ' setting of 40 on a 240-wide screen gives DimScale 2 and so 20 pixels a tick.
        Config.AnimationsSpeed = CInt(CInt(SettingsOps.GetSetting("AnimationsSpeed")) / Config.DimScale)
        Config.PushIcons = CBool(SettingsOps.GetSetting("PushIcons"))
        Config.TaskBar = CBool(SettingsOps.GetSetting("TaskBar"))

        ' The old bitmaps are released before new ones are loaded, because this method runs again
        ' after Settings.
        Utility.DestroyBmp(Config.NotifyLittleBmp)
        Utility.DestroyBmp(Config.NotifyBigBmp)
        Config.NotifyLittleBmp = Utility.FileToBMP(IO.Path.Combine(Config.DirGfx, "NotifyLittle.png"), True, CInt(24 / Config.DimScale), CInt(24 / Config.DimScale), Nothing)
        Config.NotifyBigBmp = Utility.FileToBMP(IO.Path.Combine(Config.DirGfx, "NotifyBig.png"), True, CInt(36 / Config.DimScale), CInt(24 / Config.DimScale), Nothing)
        Config.FntNotify = New Font(Config.FontName, 9, FontStyle.Bold)

        ' Colours are stored as ARGB integers in text, as Color.ToArgb gives them.
        Config.TextColorCalTop = New SolidBrush(Color.FromArgb(CInt(SettingsOps.GetSetting("TextColorCalTop"))))
        Config.TextSizeCalTop = CInt(SettingsOps.GetSetting("TextSizeCalTop"))
        Config.TextColorCalCenter = New SolidBrush(Color.FromArgb(CInt(SettingsOps.GetSetting("TextColorCalCenter"))))
        Config.TextSizeCalCenter = CInt(SettingsOps.GetSetting("TextSizeCalCenter"))

        'Tasti in basso: sinistro e destro
        Config.MenuRect1 = New Rectangle(0, ScreenRect.Height - CInt(40 / Config.DimScale), ScreenRect.Width \ 2, CInt(40 / Config.DimScale))
        ' The right key takes the remaining width, so an odd screen width is still covered. On
        ' 480x640 this gives MenuRect1 (0,600,240,40) and MenuRect2 (240,600,240,40).
        Config.MenuRect2 = New Rectangle(Config.MenuRect1.Right, Config.MenuRect1.Top, ScreenRect.Width - Config.MenuRect1.Width, Config.MenuRect1.Height)
        ' Cleared so a key held during a reload is not left highlighted.
        Config.MenuPushed1 = False
        Config.MenuPushed2 = False

        If HomePage IsNot Nothing Then HomePage.Dispose()
        If IconsPage IsNot Nothing Then IconsPage.Dispose()
        ' Set to Nothing so that Tick and OnPaint do not reach a disposed picker after a reload.
        If AddList IsNot Nothing Then AddList.Dispose() : AddList = Nothing
        HomePage = New Home(ScreenRect)
        IconsPage = New Icons(ScreenRect)
        ' Must follow the creation of IconsPage, whose state it reads.
        SetMenuTxt()

        If Config.TaskBar Then : Utility.ShowTaskBar() : Else : Utility.HideTaskBar() : End If

        Utility.DestroyBmp(gOff)
        gOff = New Bitmap(ScreenRect.Width, ScreenRect.Height)
        ' The timer is created only on the first run, so reloads do not add a second tick handler.
        If tmr Is Nothing Then
            tmr = New Timer
            tmr.Interval = 40
            tmr.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' What the soft keys do now: they close the picker while it is open, end an Icons mode,
    ''' or switch page.
    ''' </summary>
    Private Sub SetMenuTxt()
        ' Precedence: an open picker wins, then the Icons page, then Home. DestPosition is tested
        ' rather than Position, so the labels change as soon as a slide starts.
        If IconsPage.AddActive Then
            Config.MenuTxt1 = "Cancel" : Config.MenuTxt2 = "Add"
        ElseIf IconsPage.DestPosition.X = 0 Then
            If IconsPage.EditActive Or IconsPage.MoveActive Or IconsPage.DelActive Then
                Config.MenuTxt1 = "Done"
            Else
                Config.MenuTxt1 = "Home"
            End If
            Config.MenuTxt2 = "Menu"
        Else
            Config.MenuTxt1 = "Icons" : Config.MenuTxt2 = "Menu"
        End If
    End Sub

    ''' <summary>
    ''' While the open animation runs, a tick does nothing else. Otherwise it ticks the panels,
    ''' slides them, updates the labels and redraws the panel bitmaps that are visible.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr.Tick
        If Config.OpenAnim Then
            ' The rectangle grows from the centre over the last frame; once it covers the screen
            ' the link starts.
            If AnimRect.IsEmpty Then AnimRect = New Rectangle(ScreenRect.Width \ 2, ScreenRect.Height \ 2, 0, 0)
            ' Inflate adds the speed on every side. On 480x640 with speed 40 the rectangle is
            ' (240-40n, 320-40n, 80n, 80n) after n ticks, and it first contains the screen at n=8
            ' (x=-80, y=0, 640x640).
            AnimRect.Inflate(Config.AnimationsSpeed, Config.AnimationsSpeed)
            If AnimRect.Contains(ScreenRect) Then
                ' Refresh paints at once, so the fully covered screen is drawn before the program
                ' is started.
                Me.Refresh()
                Config.OpenAnim = False
                AnimRect = Rectangle.Empty
                ' Link and LinkArgs were set together with OpenAnim by whatever started the
                ' animation.
                Utility.StartProgram(Config.Link, Config.LinkArgs)
            End If
            Me.Invalidate()
            Exit Sub
        End If

        IconsPage.Tick()
        If AddList IsNot Nothing Then AddList.Tick()

        ' Each panel moves toward its destination by the step Utility.SlideTo gives for
        ' AnimationsSpeed. Home and Icons sit side by side, one screen width apart.
        HomePage.Position = SlidePanel(HomePage.Position, HomePage.DestPosition)
        IconsPage.Position = SlidePanel(IconsPage.Position, IconsPage.DestPosition)
        If AddList IsNot Nothing Then
            AddList.Position = SlidePanel(AddList.Position, AddList.DestPosition)
            ' Once it has slid out the picker is no longer needed.
            If Not IconsPage.AddActive AndAlso AddList.Position = AddList.DestPosition Then AddList.Dispose() : AddList = Nothing
        End If
        SetMenuTxt()

        ' A panel wholly off screen is not redrawn and keeps its last bitmap. The picker is
        ' redrawn on every tick while it exists.
        If ScreenRect.IntersectsWith(HomePage.Position) Then HomePage.DrawBmp()
        If ScreenRect.IntersectsWith(IconsPage.Position) Then IconsPage.DrawBmp()
        If AddList IsNot Nothing Then AddList.DrawBmp()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Rectangle is a structure passed ByVal, so Offset changes a copy, which is returned for the
    ''' caller to assign.
    ''' </summary>
    Private Function SlidePanel(ByVal Position As Rectangle, ByVal DestPosition As Rectangle) As Rectangle
        Dim Offset As Point = Utility.SlideTo(Position.Location, DestPosition.Location, Config.AnimationsSpeed)
        Position.Offset(Offset)
        Return Position
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' gOff is Nothing until the first Load.
        If gOff Is Nothing Then Exit Sub
        Using g As Graphics = Graphics.FromImage(gOff)
            ' Draw order: Home, Icons, the picker on top of them, then the soft keys, then the
            ' animation rectangle over everything.
            g.DrawImage(HomePage.HomeBmp, HomePage.Position.X, HomePage.Position.Y)
            g.DrawImage(IconsPage.IconsBmp, IconsPage.Position.X, IconsPage.Position.Y)
            If AddList IsNot Nothing Then g.DrawImage(AddList.ScrollListBmp, AddList.Position.X, AddList.Position.Y)

            'Tasti
            Dim FntMenu As New Font(Config.FontName, 12, FontStyle.Bold)
            ' A pushed key is filled steel blue, otherwise black.
            g.FillRectangle(IIf(Config.MenuPushed1, Config.brsSteelBlue, Config.brsBlack), Config.MenuRect1)
            g.FillRectangle(IIf(Config.MenuPushed2, Config.brsSteelBlue, Config.brsBlack), Config.MenuRect2)
            Utility.WriteShadowText(g, Config.MenuTxt1, FntMenu, Config.brsWhite, Config.brsGray, Config.MenuRect1, 0, CInt(2 / Config.DimScale), "Center", "Center")
            Utility.WriteShadowText(g, Config.MenuTxt2, FntMenu, Config.brsWhite, Config.brsGray, Config.MenuRect2, 0, CInt(2 / Config.DimScale), "Center", "Center")
            ' The font is created and disposed on every paint.
            FntMenu.Dispose()

            ' Drawn only after the first animation tick has given AnimRect a size.
            If Config.OpenAnim AndAlso Not AnimRect.IsEmpty Then g.FillRectangle(Config.OpenAnimColor, AnimRect)
        End Using
        e.Graphics.DrawImage(gOff, 0, 0)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Non faccio nulla, per evitare il tremolio
    End Sub

    ''' <summary>
    ''' Nothing responds during the open animation. A press on the left key only marks it and goes
    ''' no further, and its action waits for MouseUp. A press on the right key is marked and is
    ''' still passed on to the panels.
    ''' </summary>
    Private Sub drateTix_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim MousePos As New Point(e.X, e.Y)
        If Config.OpenAnim Then Exit Sub
        If Config.MenuRect1.Contains(MousePos) Then
            Config.MenuPushed1 = True
            Exit Sub
        End If
        If Config.MenuRect2.Contains(MousePos) Then
            ' While the picker is open the right key adds the picks.
            If IconsPage.AddActive Then Exit Sub
            Config.MenuPushed2 = True
        End If
        ' Every panel receives the press, whichever one is on screen.
        HomePage.MouseDown(MousePos)
        IconsPage.MouseDown(MousePos)
        If AddList IsNot Nothing Then AddList.MouseDown(MousePos)
    End Sub

    Private Sub drateTix_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Only a finger on the screen moves.
        If e.Button = MouseButtons.None Or Config.OpenAnim Or Config.MenuPushed1 Then Exit Sub
        Dim MousePos As New Point(e.X, e.Y)
        HomePage.MouseMove(MousePos)
        IconsPage.MouseMove(MousePos)
        If AddList IsNot Nothing Then AddList.MouseMove(MousePos)
    End Sub

    ''' <summary>
    ''' The left key acts only if both the press and the release fall inside MenuRect1, so sliding
    ''' off cancels it. In Add mode the right key adds the picks even though its press was never
    ''' marked.
    ''' </summary>
    Private Sub drateTix_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Dim MousePos As New Point(e.X, e.Y)
        If Config.OpenAnim Then Exit Sub
        If Config.MenuPushed1 Then
            Config.MenuPushed1 = False
            If Config.MenuRect1.Contains(MousePos) Then LeftKey()
        ElseIf IconsPage.AddActive AndAlso Config.MenuRect2.Contains(MousePos) Then
            CloseAddList(True)
        Else
            HomePage.MouseUp(MousePos)
            ' Exit from the menu has closed the window.
            If Me.IsDisposed Then Exit Sub
            IconsPage.MouseUp(MousePos)
            If Me.IsDisposed Then Exit Sub
            If AddList IsNot Nothing Then AddList.MouseUp(MousePos)
            ' IconsPage sets AddActive from its menu, and the picker is created here after the
            ' release. The Nothing check keeps a second picker from being made.
            If IconsPage.AddActive AndAlso AddList Is Nothing Then OpenAddList()
        End If
        ' The labels are updated at once rather than on the next tick.
        SetMenuTxt()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The left soft key: closes the picker, ends the Icons mode, or switches between the Home
    ''' and the Icons page.
    ''' </summary>
    Private Sub LeftKey()
        If IconsPage.AddActive Then
            CloseAddList(False)
        ElseIf IconsPage.DestPosition.X = 0 Then
            If IconsPage.EditActive Or IconsPage.MoveActive Or IconsPage.DelActive Then
                ' Ending a mode leaves the page where it is.
                IconsPage.EditActive = False : IconsPage.MoveActive = False : IconsPage.DelActive = False
            Else
                ' The Icons menu and the right-key highlight are cleared, then Home slides in from
                ' the left while Icons slides out to x = width.
                IconsPage.ShowMenu = False : Config.MenuPushed2 = False
                HomePage.DestPosition = New Rectangle(0, 0, ScreenRect.Width, ScreenRect.Height)
                IconsPage.DestPosition = New Rectangle(ScreenRect.Width, 0, ScreenRect.Width, ScreenRect.Height)
            End If
        Else
            HomePage.ShowMenu = False : Config.MenuPushed2 = False
            ' The reverse of the case above: Home leaves to x = -width and Icons slides to 0.
            HomePage.DestPosition = New Rectangle(-ScreenRect.Width, 0, ScreenRect.Width, ScreenRect.Height)
            IconsPage.DestPosition = New Rectangle(0, 0, ScreenRect.Width, ScreenRect.Height)
        End If
    End Sub

    ''' <summary>
    ''' The picker of files and contacts slides in over the Icons page.
    ''' </summary>
    Private Sub OpenAddList()
        ' A new picker is built on each open, and OnPaint draws it over the Icons page.
        AddList = New ScrollList(ScreenRect)
        With AddList
            .ColBack = Config.brsWhite
            .ColRow = Config.brsWhite
            .ColAltRow = Config.brsLavender
            .ColSelRow = Config.brsGreenYellow
            .ColFntTop = Config.brsWhite
            .ColFntTopDisabled = Config.brsGray
            .ColFntTopShadow = Config.brsBlack
            .ColFntBottom = Config.brsWhite
            .ColFntBottomShadow = Config.brsBlack
            .ColTop = Config.brsSteelBlue
            .ColBottom = Config.brsSteelBlue
            .Title = "Add icons"
            .FilesActive = True
            .ContactsActive = True
            .MultipleSelection = True
            .ShowExts = ""
            ' The list opens at the root "\".
            .CreateList("Files", "\")
            .DestPosition = New Rectangle(0, 0, ScreenRect.Width, ScreenRect.Height)
        End With
        ' The Icons page slides off to the left while the picker slides in to 0.
        IconsPage.DestPosition = New Rectangle(-ScreenRect.Width, 0, ScreenRect.Width, ScreenRect.Height)
    End Sub

    ''' <summary>
    ''' With Add, one icon is made for each pick, in their order, and saved; either way the
    ''' picker slides out and the Icons page comes back.
    ''' </summary>
    Private Sub CloseAddList(ByVal AddIcons As Boolean)
        ' A row is "File: " plus a path (6 characters), and any other row is read as "Contact: "
        ' (9 characters) plus name|number. "Contact: Rossi Mario|333111" gives the name "Rossi
        ' Mario" and the link "call:333111". "File: /tmp/programmi/prog.sh" gives the link to that
        ' path and the name "prog".
        If AddIcons Then
            For Each Riga As String In AddList.AddedRows
                Dim NewIcon As New drateTix2Library.MyIcon
                NewIcon.Type = "Normal"
                If Riga.StartsWith("File: ") Then
                    NewIcon.Link = Riga.Substring(6)
                    NewIcon.Name = IO.Path.GetFileNameWithoutExtension(NewIcon.Link)
                Else
                    Dim Contatto As String = Riga.Substring(9)
                    NewIcon.Name = Contatto.Substring(0, Contatto.LastIndexOf("|"))
                    NewIcon.Link = "call:" & Contatto.Substring(Contatto.LastIndexOf("|") + 1)
                End If
                Config.SettingsOps.Icons.Add(NewIcon)
            Next
            ' Saved once after all picks are added, and then the Icons page is re-initialised.
            Config.SettingsOps.Save()
            IconsPage.InitializeIcons()
        End If
        ' Cleared before the slide, so Tick disposes the picker once it reaches x = width.
        IconsPage.AddActive = False
        AddList.DestPosition = New Rectangle(ScreenRect.Width, 0, ScreenRect.Width, ScreenRect.Height)
        IconsPage.DestPosition = New Rectangle(0, 0, ScreenRect.Width, ScreenRect.Height)
    End Sub

    Private Sub drateTix_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Point.IsEmpty means (0,0), so keys go only to a panel that has fully arrived on screen,
        ' never to one in mid-slide.
        If HomePage.Position.Location.IsEmpty Then HomePage.KeyDown(e.KeyCode)
        If IconsPage.Position.Location.IsEmpty Then IconsPage.KeyDown(e.KeyCode)
    End Sub

    Private Sub drateTix_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Disposed so no tick runs on the closed window.
        tmr.Dispose() : tmr = Nothing
    End Sub
End Class
