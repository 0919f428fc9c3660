''' <summary> Icons Class: setup, the icons grid and the finger moves
''' </summary>
''' <remarks>Sizes are laid out for a 480-pixel-wide screen and divided by Config.DimScale.</remarks>
Partial Public Class Icons

    ''' <summary>
    ''' Builds the bitmaps, colours, fonts and menu of the Icons page from Config.SettingsOps, then
    ''' the icons grid. The page starts one screen to the right of Home, until the left soft key
    ''' slides it in.
    ''' </summary>
    Public Sub New(ByVal Screen As Rectangle)
        Dim D As Single = Config.DimScale
        m_Position = New Rectangle(Screen.Width, 0, Screen.Width, Screen.Height)
        m_DestPosition = m_Position
        m_IconsBmp = New Bitmap(Screen.Width, Screen.Height)

        'Sfondo: il colore, e sopra l'immagine senza il colore del suo pixel in alto a sinistra
        BackColorIconsPage = GetColor("IconsBackColor")
        Back = New Bitmap(Screen.Width, Screen.Height)
        Using g As Graphics = Graphics.FromImage(Back)
            g.Clear(BackColorIconsPage)
            Dim BackImm As Bitmap = Utility.FileToBMP(GfxFile(GetSet("IconsBackImage")), True, Screen.Width, Screen.Height, Nothing)
            If BackImm IsNot Nothing Then
                Config.ia.SetColorKey(BackImm.GetPixel(0, 0), BackImm.GetPixel(0, 0))
                g.DrawImage(BackImm, New Rectangle(0, 0, Screen.Width, Screen.Height), 0, 0, BackImm.Width, BackImm.Height, GraphicsUnit.Pixel, Config.ia)
                Utility.DestroyBmp(BackImm)
            End If
        End Using

        'Nomi delle icone
        ShowNameIcons = CBool(GetSet("IconsShowName"))
        StrFormIcons = New StringFormat
        StrFormIcons.Alignment = StringAlignment.Center
        IconSize = New Size(CInt(GetSet("IconWidth")), CInt(GetSet("IconHeight")))
        IconTextColor = GetColor("IconsTextColor")
        BackText = CBool(GetSet("IconsBackText"))
        BackTextColor = New SolidBrush(GetColor("IconsBackTextColor"))
        BackTextRounded = CBool(GetSet("IconsBackTextRounded"))
        BackTextRoundedColor = New SolidBrush(GetColor("IconsBackTextRoundedColor"))
        IconSpaceBySide = New Size(CInt(CInt(GetSet("IconsSpaceBySide")) / D), CInt(CInt(GetSet("IconsSpaceBySide")) / D))
        FntIcon = New Font(Config.FontName, 9, FontStyle.Regular)

        'Immagini: ognuna ha come colore trasparente il suo pixel in alto a sinistra
        PageOn = Utility.FileToBMP(GfxFile("IconsPageOn.png"), True, CInt(12 / D), CInt(12 / D), Nothing)
        PageOff = Utility.FileToBMP(GfxFile("IconsPageOff.png"), True, CInt(12 / D), CInt(12 / D), Nothing)
        BackIconsText = Utility.FileToBMP(GfxFile("IconsNoIcons.png"), True, CInt(440 / D), CInt(30 / D), Nothing)
        EditIcon = Utility.FileToBMP(GfxFile("IconsEdit.png"), True, CInt(32 / D), CInt(32 / D), Nothing)
        ColEdit = EditIcon.GetPixel(0, 0)
        DelIcon = Utility.FileToBMP(GfxFile("IconsDel.png"), True, CInt(32 / D), CInt(32 / D), Nothing)
        ColDel = DelIcon.GetPixel(0, 0)
        DefaultIcon = Utility.FileToBMP(GfxFile("IconsDefault.png"), True, IconSize.Width, IconSize.Height, Nothing)
        ColDefIcon = DefaultIcon.GetPixel(0, 0)
        DefaultContact = Utility.FileToBMP(GfxFile("IconsContact.png"), True, IconSize.Width, IconSize.Height, Nothing)
        ColDefContact = DefaultContact.GetPixel(0, 0)

        PageActive = 1
        MoveIcon = -1
        MoveOverIcon = -1

        'Menu, sopra il tasto Menu: otto voci una sotto l'altra
        RectBackMenu = New Rectangle(Config.MenuRect2.Left, Config.MenuRect1.Top - CInt(400 / D), Config.MenuRect2.Width, CInt(400 / D))
        Dim Voci() As String = {"Add", "Edit", "Move", "Delete", "Settings", "Donate", "About", "Exit"}
        Dim RectVoci(7) As Rectangle
        BackMenu = Utility.FileToBMP(GfxFile("IconsMenu.png"), True, RectBackMenu.Width, RectBackMenu.Height, Nothing)
        Using g As Graphics = Graphics.FromImage(BackMenu)
            Dim FntMenu As New Font(Config.FontName, 12, FontStyle.Bold)
            For i As Int32 = 0 To 7
                Dim RectVoce As New Rectangle(0, i * BackMenu.Height \ 8, BackMenu.Width, BackMenu.Height \ 8)
                Utility.WriteShadowText(g, Voci(i), FntMenu, Config.brsWhite, Config.brsBlack, RectVoce, 0, CInt(2 / D), "Center", "Center")
                RectVoce.Offset(RectBackMenu.Location)
                RectVoci(i) = RectVoce
            Next
        End Using
        RectAdd = RectVoci(0) : RectEdit = RectVoci(1) : RectMove = RectVoci(2) : RectDel = RectVoci(3)
        RectSettings = RectVoci(4) : RectDonate = RectVoci(5) : RectAbout = RectVoci(6) : RectExit = RectVoci(7)

        InitializeIcons()
    End Sub

    Private Function GetSet(ByVal Name As String) As String
        Return Config.SettingsOps.GetSetting(Name)
    End Function
    Private Function GetColor(ByVal Name As String) As Color
        Return Color.FromArgb(CInt(Config.SettingsOps.GetSetting(Name)))
    End Function
    Private Function GfxFile(ByVal FileName As String) As String
        Return IO.Path.Combine(Config.DirGfx, FileName)
    End Function

    ''' <summary>
    ''' Lays out the icons of Config.SettingsOps.Icons page by page in one grid, centred above the
    ''' page dots, and loads each icon's image and name label. A cell holds the icon, the space
    ''' around it and, with names shown, two lines of name. With 64 px icons, space 20 and a 480x640
    ''' screen, 5 icons fit in a row.
    ''' </summary>
    Public Sub InitializeIcons()
        Dim D As Single = Config.DimScale
        NumIcons = Config.SettingsOps.Icons.Count

        Dim NameHeight As Int32 = 0
        If ShowNameIcons Then
            Using g As Graphics = Graphics.FromImage(m_IconsBmp)
                NameHeight = CInt(g.MeasureString("Ag" & Environment.NewLine & "Ag", FntIcon).Height + 4 / D)
            End Using
        End If
        SpaceForIcon = New Size(IconSize.Width + IconSpaceBySide.Width, IconSize.Height + IconSpaceBySide.Height + NameHeight)

        Dim AreaHeight As Int32 = m_Position.Height - Config.MenuRect1.Height - PageOn.Height
        Dim Cols As Int32 = m_Position.Width \ SpaceForIcon.Width
        Dim Rows As Int32 = AreaHeight \ SpaceForIcon.Height
        NumIconsXPage = Cols * Rows
        NumPages = (NumIcons + NumIconsXPage - 1) \ NumIconsXPage
        If PageActive < 1 Then PageActive = 1

        Dim OffX As Int32 = (m_Position.Width - Cols * SpaceForIcon.Width) \ 2 + IconSpaceBySide.Width \ 2
        Dim OffY As Int32 = (AreaHeight - Rows * SpaceForIcon.Height) \ 2 + IconSpaceBySide.Height \ 2
        For i As Int32 = 0 To NumIcons - 1
            Dim Cella As Int32 = i Mod NumIconsXPage
            With Config.SettingsOps.Icons.Item(i)
                Utility.DestroyBmp(.BitmapImage)
                ' Without an image DrawPage uses the default or the contact image.
                If .Image <> String.Empty Then .BitmapImage = Utility.FileToBMP(GfxFile(.Image), True, IconSize.Width, IconSize.Height, Nothing)
                If .BitmapImage IsNot Nothing Then .TraspColor = .BitmapImage.GetPixel(0, 0)
                .Position = New Rectangle(OffX + (Cella Mod Cols) * SpaceForIcon.Width, OffY + (Cella \ Cols) * SpaceForIcon.Height, IconSize.Width, IconSize.Height)
                .MovePosition = .Position
            End With
            If ShowNameIcons Then DrawBitmapName(i)
        Next
    End Sub

    ''' <summary>
    ''' With the menu open it marks the item under the finger. In move mode with an icon held, the
    ''' icon follows the finger over the icon it would take the place of. Otherwise a finger that
    ''' is down drags the page sideways; Tick, Draw and MouseUp turn that into a change of page.
    ''' </summary>
    Public Sub MouseMove(ByVal MousePos As Point)
        If ShowMenu Then
            RectSelMenu = Nothing
            For Each Voce As Rectangle In New Rectangle() {RectAdd, RectEdit, RectMove, RectDel, RectSettings, RectDonate, RectAbout, RectExit}
                If Voce.Contains(MousePos) Then RectSelMenu = Voce
            Next
        ElseIf MoveActive AndAlso MoveIcon >= 0 Then
            MovePoint = MousePos
            ' GetOverIcon clears IconClicked, which MouseDown has already left at -1 for a held icon.
            MoveOverIcon = GetOverIcon(MousePos)
        ElseIf Not MouseIni.IsEmpty Then
            PagePos.X = MousePos.X - MouseIni.X
        End If
    End Sub

End Class
