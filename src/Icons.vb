' Draws a paged grid of launcher icons into a bitmap and turns touch input into page swipes,
' launches and icon edits. The icon list comes from Config.SettingsOps.Icons, and each icon's
' Position is in page coordinates. MouseDown records the press and hit-tests the active page.
' MouseUp turns the drag offset PagePos into a page change, or handles a menu or icon tap. Each
' frame, Tick eases PagePos back to zero and Draw (through DrawBmp) paints the background, the
' pages, the page dots and the menu. The paint state is shared through PageActive, PagePos,
' GoToPage/GoToPageX and the mode flags.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System
Imports Microsoft.WindowsMobile.Status

Partial Public Class Icons
    Implements IDisposable

    ''' <summary>
    ''' Rectangle of the icon area: Draw uses its Width as the page width and its Height to place
    ''' the page dots, and MouseUp only handles swipes and taps while its X and Y are both 0.
    ''' </summary>
    Public Property Position() As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal value As Rectangle)
            m_Position = value
        End Set
    End Property

    Public Property DestPosition() As Rectangle
        Get
            Return m_DestPosition
        End Get
        Set(ByVal value As Rectangle)
            m_DestPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Releases each bitmap this class loads through Utility.DestroyBmp; the per-icon name and
    ''' image bitmaps are freed separately, for example when an icon is deleted in MouseUp.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose

        Utility.DestroyBmp(m_IconsBmp)
        Utility.DestroyBmp(Back)
        Utility.DestroyBmp(PageOn)
        Utility.DestroyBmp(PageOff)
        Utility.DestroyBmp(BackIconsText)
        Utility.DestroyBmp(BackMenu)
        Utility.DestroyBmp(EditIcon)
        Utility.DestroyBmp(DelIcon)
        Utility.DestroyBmp(DefaultIcon)
        Utility.DestroyBmp(DefaultContact)
        ' Rectangle is a structure, so assigning Nothing resets these to Rectangle.Empty.
        Position = Nothing
        DestPosition = Nothing

    End Sub


    ''' <summary>
    ''' One-based index of the page at rest; DrawPage maps page P to icon indices starting at
    ''' (P-1)*NumIconsXPage.
    ''' </summary>
    Public PageActive As Int32
    ''' <summary>
    ''' Horizontal drag offset of the active page in pixels; positive reveals the previous page on
    ''' the left, negative the next page on the right, and Tick eases it back to 0.
    ''' </summary>
    Public PagePos As Point
    ''' <summary>
    ''' A nonzero GoToPage starts an animated jump to that page, and GoToPageX is the remaining
    ''' slide offset whose sign sets the direction; Draw steps it toward 0 and then clears both.
    ''' </summary>
    Public GoToPage As Int32, GoToPageX As Int32
    Dim Back As Bitmap
    Dim BackColorIconsPage As Color
    Dim ShowNameIcons As Boolean
    Dim StrFormIcons As StringFormat
    Dim IconSize As Size
    Dim IconTextColor As Color
    Dim BackText As Boolean, BackTextColor As SolidBrush
    Dim BackTextRounded As Boolean, BackTextRoundedColor As SolidBrush
    Dim IconSpaceBySide As Size
    Dim NumIcons As Int32
    Dim NumIconsXPage As Int32
    Dim SpaceForIcon As Size
    Public NumPages As Int32
    ''' <summary>
    ''' Index of the icon under the finger, or -1 for none; DrawPage shrinks this icon as press
    ''' feedback.
    ''' </summary>
    Public IconClicked As Int32 = -1
    Dim PageOn As Bitmap
    Dim PageOff As Bitmap
    Dim FntIcon As Font
    Public MouseIni As Point
    Public NoIconsLettAct As Int32
    Dim BackIconsText As Bitmap
    ''' <summary>
    ''' The menu handler in MouseUp sets one of these mode flags and closes the menu; Draw and
    ''' DrawPage change their output for each active mode.
    ''' </summary>
    Public ShowMenu As Boolean
    Dim BackMenu As Bitmap
    Dim RectBackMenu As Rectangle
    Dim RectAdd As Rectangle, RectEdit As Rectangle, RectMove As Rectangle, RectDel As Rectangle, RectSettings As Rectangle, RectDonate As Rectangle, RectAbout As Rectangle, RectExit As Rectangle
    Dim RectSelMenu As Rectangle
    Public AddActive As Boolean
    Public EditActive As Boolean
    Public DelActive As Boolean
    Public MoveActive As Boolean
    ''' <summary>
    ''' Press point of the icon picked up in move mode; Empty means no icon is held, and Tick keeps
    ''' easing PagePos while one is held.
    ''' </summary>
    Dim MovePoint As Point
    ''' <summary>
    ''' Index of the icon being moved and of the icon it is hovering over, with -1 meaning none;
    ''' DrawPage uses the pair to slide the icons between them.
    ''' </summary>
    Dim MoveIcon As Int32
    Dim MoveOverIcon As Int32
    Dim EditIcon As Bitmap
    Dim DelIcon As Bitmap
    Dim ColEdit As Color
    Dim ColDel As Color
    ''' <summary>
    ''' Fallback images for icons that have no BitmapImage, with their colour keys for transparency;
    ''' contacts use DefaultContact.
    ''' </summary>
    Dim DefaultIcon As Bitmap
    Dim DefaultContact As Bitmap
    Dim ColDefIcon As Color
    Dim ColDefContact As Color

    ''' <summary>
    ''' Rebuilds the cached caption bitmap of icon NIcon. The name is wrapped to the icon slot width
    ''' and measured with a Graphics on IconsBmp, so IconsBmp must exist first. A bitmap is then
    ''' sized to fit the text and the text is drawn into it. If the wrapped text is empty, the old
    ''' caption is destroyed and no new bitmap is made.
    ''' </summary>
    Sub DrawBitmapName(ByVal NIcon As Int32)

        Dim TextString As String
        Dim TextSize As Size

        Dim iconadadisegnare As drateTix2Library.MyIcon = Config.SettingsOps.Icons.Item(NIcon)

        With iconadadisegnare

            Utility.DestroyBmp(.BitmapName)

            Using g As Graphics = Graphics.FromImage(IconsBmp)
                TextString = Utility.TextWrap(g, .Name, FntIcon, SpaceForIcon.Width)
                If TextString <> String.Empty Then TextSize = g.MeasureString(TextString, FntIcon).ToSize
            End Using

            If TextString <> String.Empty Then

                ' The background variant pads the height by 2/DimScale, e.g. 4 px when DimScale is
                ' 0.5.
                Dim TextHeight As Int32 = TextSize.Height
                If BackText Then TextHeight += 2 / Config.DimScale
                ' The rounded style adds TextHeight to the width, leaving TextHeight/2 at each
                ' side for the rounded ends. Example: text 60x14 with BackText on and DimScale 1
                ' gives height 16 and width 60+16+2 = 78.
                If BackTextRounded Then
                    .BitmapName = New Bitmap(CInt(TextSize.Width + TextHeight + (2 / Config.DimScale)), TextHeight)
                Else
                    .BitmapName = New Bitmap(CInt(TextSize.Width + (2 / Config.DimScale)), TextHeight)
                End If

                Using g As Graphics = Graphics.FromImage(.BitmapName), BrsText As New SolidBrush(IconTextColor)
                    If BackTextRounded Then
                        ' DrawPage uses pixel (0,0) as the transparent key, so this fill colour is
                        ' keyed out; with the rounded style the corner lies outside the rounded
                        ' shape, so only the shape stays visible.
                        g.Clear(Color.Fuchsia)
                        Utility.TextSubRect(g, BackTextRoundedColor, New Point(TextHeight / 2, 0), TextSize.Width, TextHeight)
                    Else
                        g.Clear(Color.DimGray)
                    End If
                    ' Text is centred on half the bitmap width; the BackText branch passes
                    ' 2/DimScale instead of 0, matching the extra height added above.
                    If BackText Then
                        Utility.WriteShadowText(g, TextString, FntIcon, BrsText, BackTextColor, .BitmapName.Width / 2, 0, 0, 2 / Config.DimScale, "Center", "")
                    Else
                        Utility.WriteShadowText(g, TextString, FntIcon, BrsText, BackTextColor, .BitmapName.Width / 2, 0, 0, 0, "Center", "")
                    End If
                End Using

            End If

        End With

    End Sub

    ''' <summary>
    ''' Paints one frame: a scrolled background, then either the pages (jump animation, drag with a
    ''' neighbour page, or rest), the held icon and the page dots, or a hint bar when there are no
    ''' pages, and finally the menu on top.
    ''' </summary>
    Sub Draw(ByRef g As Graphics)

        ' A background wider than the view scrolls in proportion to page progress, spreading
        ' Back.Width - Width over (NumPages-1) page widths. Example: width 240, 3 pages and Back
        ' 400 give TotOff 480 and a range of 160, so page 2 at rest gives Pag 240 and OffBackX 80.
        If Back.Width > m_Position.Width Then
            Dim TotOff As Int32 = (NumPages - 1) * m_Position.Width
            Dim OffBackX As Int32
            If GoToPage > 0 Then
                If PageActive = 1 Then
                    ' When jumping from page 1, the offset runs from 0 (GoToPageX equal to the
                    ' full width) to the full range (GoToPageX 0).
                    OffBackX = Back.Width - m_Position.Width - ((Back.Width - m_Position.Width) * (GoToPageX / m_Position.Width))
                Else
                    Dim Pag As Int32 = (PageActive - 1) * m_Position.Width
                    ' On other pages the resting offset of the current page is scaled by the
                    ' remaining fraction |GoToPageX|/Width.
                    OffBackX = (Back.Width - m_Position.Width) * (Pag / TotOff)
                    OffBackX = OffBackX * Math.Abs(GoToPageX) / m_Position.Width
                End If
            Else

                ' Subtracting PagePos.X means dragging left (negative) moves the background toward
                ' the next page's offset.
                Dim Pag As Int32 = ((PageActive - 1) * m_Position.Width) + (-1 * PagePos.X)
                ' With a single page there is no width to spread over, so the background stays at 0.
                If TotOff > 0 Then OffBackX = (Back.Width - m_Position.Width) * (Pag / TotOff)

            End If

            ' Clamping keeps the image covering the view even when the drag goes past the first or
            ' last page.
            If OffBackX < 0 Then OffBackX = 0
            If OffBackX > Back.Width - m_Position.Width Then OffBackX = Back.Width - m_Position.Width

            g.DrawImage(Back, -OffBackX, 0)
        Else
            g.DrawImage(Back, 0, 0)
        End If

        If NumPages > 0 Then

            If GoToPage > 0 Then

                ' The target page is drawn at GoToPageX and the current page one width beside it.
                ' Each frame moves both by AnimationsSpeed, and once the offset crosses 0 the
                ' target becomes PageActive. Example: width 240 and speed 40 finish in 6 frames.
                DrawPage(g, GoToPage, New Point(GoToPageX, 0))

                If GoToPageX > 0 Then
                    DrawPage(g, PageActive, New Point(GoToPageX - m_Position.Width, 0))
                    GoToPageX -= Config.AnimationsSpeed
                    If GoToPageX <= 0 Then
                        PageActive = GoToPage
                        GoToPage = 0
                        GoToPageX = 0
                    End If
                Else
                    DrawPage(g, PageActive, New Point(GoToPageX + m_Position.Width, 0))
                    GoToPageX += Config.AnimationsSpeed
                    If GoToPageX >= 0 Then
                        PageActive = GoToPage
                        GoToPage = 0
                        GoToPageX = 0
                    End If
                End If

            Else

                ' Works on a copy so the jitter below never alters the real drag offset.
                Dim PagePos1 As Point = PagePos

                ' In move mode the page shakes: each axis shifts by 1 up to 3/DimScale (exclusive)
                ' pixels in a random direction each frame; Next(1,10) gives 1 to 9, so the
                ' positive side is taken 4 times in 9.
                If MoveActive Then
                    Dim RandomNum As New Random
                    If RandomNum.Next(1, 10) Mod 2 = 0 Then
                        PagePos1.Offset(RandomNum.Next(1, 3 / Config.DimScale), 0)
                    Else
                        PagePos1.Offset(-RandomNum.Next(1, 3 / Config.DimScale), 0)
                    End If
                    If RandomNum.Next(1, 10) Mod 2 = 0 Then
                        PagePos1.Offset(0, RandomNum.Next(1, 3 / Config.DimScale))
                    Else
                        PagePos1.Offset(0, -RandomNum.Next(1, 3 / Config.DimScale))
                    End If
                End If

                ' Adds a 25 ms pause to frames drawn while the view is at rest at the origin and
                ' the start info text is hidden.
                If m_Position.X = 0 And PagePos.X = 0 And Config.InfoStartTextShow = False Then System.Threading.Thread.Sleep(25) 'CalcoloCPU

                DrawPage(g, PageActive, PagePos1)

                ' While dragging, the neighbour page being revealed is drawn one width to the
                ' side, but only if it exists.
                If PagePos.X <> 0 Then
                    If PageActive > 1 AndAlso PagePos.X > 0 Then
                        PagePos1.Offset(-m_Position.Width, 0)
                        DrawPage(g, PageActive - 1, PagePos1)
                    ElseIf PageActive < NumPages AndAlso PagePos.X < 0 Then
                        PagePos1.Offset(m_Position.Width, 0)
                        DrawPage(g, PageActive + 1, PagePos1)
                    End If
                End If

                ' The held icon is drawn last, centred on MovePoint and inflated by 10% per side.
                ' Example: a 48 px icon inflates by 5 px per side (4.8 rounded) to 58x58. It uses
                ' the same image fallback as DrawPage.
                If MoveActive AndAlso MoveIcon >= 0 Then
                    Dim RectMove1 As New Rectangle(MovePoint.X - (IconSize.Width / 2), MovePoint.Y - (IconSize.Height / 2), IconSize.Width, IconSize.Height)
                    RectMove1.Inflate(RectMove1.Width * 0.1, RectMove1.Height * 0.1)

                    If Config.SettingsOps.Icons.Item(MoveIcon).BitmapImage IsNot Nothing Then
                        With Config.SettingsOps.Icons.Item(MoveIcon)
                            Config.ia.SetColorKey(.TraspColor, .TraspColor)
                            g.DrawImage(.BitmapImage, RectMove1, 0, 0, .BitmapImage.Width, .BitmapImage.Height, GraphicsUnit.Pixel, Config.ia)
                        End With
                    ElseIf Config.SettingsOps.Icons.Item(MoveIcon).Link.ToLower.StartsWith("call:") Then
                        Config.ia.SetColorKey(ColDefContact, ColDefContact)
                        g.DrawImage(DefaultContact, RectMove1, 0, 0, DefaultContact.Width, DefaultContact.Height, GraphicsUnit.Pixel, Config.ia)
                    Else
                        Config.ia.SetColorKey(ColDefIcon, ColDefIcon)
                        g.DrawImage(DefaultIcon, RectMove1, 0, 0, DefaultIcon.Width, DefaultIcon.Height, GraphicsUnit.Pixel, Config.ia)
                    End If
                End If

            End If

            ' The page dots are centred in a row just above the MenuRect1 band, each taking its
            ' width plus 4/DimScale. Example: 3 pages, 8 px dots and width 240 start at (240-36)\2
            ' = 102. Both dot images use PageOff's corner pixel as the transparent key.
            If NumPages > 1 Then

                Dim PosX As Int32 = (m_Position.Width - (NumPages * (PageOff.Width + 4 / Config.DimScale))) \ 2
                Config.ia.SetColorKey(PageOff.GetPixel(0, 0), PageOff.GetPixel(0, 0))
                For i As Int32 = 1 To NumPages
                    If PageActive = i Then
                        g.DrawImage(PageOn, New Rectangle(PosX, m_Position.Height - Config.MenuRect1.Height - PageOn.Height, PageOn.Width, PageOn.Height), 0, 0, PageOn.Width, PageOn.Height, GraphicsUnit.Pixel, Config.ia)
                    Else
                        g.DrawImage(PageOff, New Rectangle(PosX, m_Position.Height - Config.MenuRect1.Height - PageOff.Height, PageOff.Width, PageOff.Height), 0, 0, PageOff.Width, PageOff.Height, GraphicsUnit.Pixel, Config.ia)
                    End If
                    PosX += PageOff.Width + 4 / Config.DimScale
                Next

            End If

        ElseIf Not ShowMenu And Not AddActive And Not EditActive And Not MoveActive And Not DelActive Then
            ' With no pages and no menu or mode active, a hint bar is drawn centred above the
            ' MenuRect1 band.
            Config.ia.SetColorKey(BackIconsText.GetPixel(0, 0), BackIconsText.GetPixel(0, 0))
            Dim RectBackIconsText As New Rectangle((m_Position.Width - BackIconsText.Width) \ 2, m_Position.Height - Config.MenuRect1.Height - BackIconsText.Height, BackIconsText.Width, BackIconsText.Height)
            g.DrawImage(BackIconsText, RectBackIconsText, 0, 0, BackIconsText.Width, BackIconsText.Height, GraphicsUnit.Pixel, Config.ia)

            Dim LblTxt As String = "Open Menu and start using drateTix"
            Utility.WriteTextLights(g, LblTxt, FntIcon, New Point(50 / Config.DimScale, RectBackIconsText.Top + (6 / Config.DimScale)), NoIconsLettAct, 2)
        End If

        ' The menu overlay is drawn over everything else; RectSelMenu, when not empty, gets a
        ' white outline.
        If ShowMenu Then

            Config.ia.SetColorKey(BackMenu.GetPixel(0, 0), BackMenu.GetPixel(0, 0))
            g.DrawImage(BackMenu, RectBackMenu, 0, 0, BackMenu.Width, BackMenu.Height, GraphicsUnit.Pixel, Config.ia)

            If Not RectSelMenu.IsEmpty Then
                Using PenSel As New Pen(Color.White, 2)
                    g.DrawRectangle(PenSel, RectSelMenu)
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Target bitmap of each frame; DrawBmp paints into it, and DrawBitmapName borrows it for text
    ''' measuring.
    ''' </summary>
    Property IconsBmp() As Bitmap
        Get
            Return m_IconsBmp
        End Get
        Set(ByVal value As Bitmap)
            m_IconsBmp = value
        End Set
    End Property

    Private m_Position As Rectangle
    Private m_DestPosition As Rectangle
    Private m_IconsBmp As Bitmap

    ''' <summary>
    ''' Renders one full frame into IconsBmp; MouseUp calls it before handing a link to the open
    ''' animation so that the frame is current.
    ''' </summary>
    Sub DrawBmp()

        Using g As Graphics = Graphics.FromImage(m_IconsBmp)
            Draw(g)
        End Using

    End Sub

    ''' <summary>
    ''' Draws the icons of page Page shifted by PosPage. The indices run from (Page-1)*NumIconsXPage
    ''' to Page*NumIconsXPage-1, capped at NumIcons-1. Example: 16 per page, page 2 and 20 icons
    ''' give 16..19. A page past the end yields an empty loop.
    ''' </summary>
    Sub DrawPage(ByRef g As Graphics, ByVal Page As Int32, ByVal PosPage As Point)

        Dim IconStart As Int32 = NumIconsXPage * (Page - 1)
        Dim IconEnd As Int32 = NumIconsXPage * (Page) - 1
        If IconEnd > NumIcons - 1 Then IconEnd = NumIcons - 1

        For i As Int32 = IconStart To IconEnd

            Dim iconadadisegnare As drateTix2Library.MyIcon = Config.SettingsOps.Icons.Item(i)

            With iconadadisegnare

                Dim RectIcon As Rectangle = .Position
                Dim SmallIcons As Boolean = False

                ' In move mode each icon's MovePosition slides a SlideTo step per frame toward a
                ' target. Icons between the held and the hovered index shift one slot to open a
                ' gap, and an icon at the page edge slides just past the screen edge; the rest
                ' return to their own Position.
                If MoveActive Then
                    Dim Offset As New Point
                    Dim MoveSpeed As Int32 = Config.AnimationsSpeed / 1.2
                    If MoveIcon <> -1 And MoveOverIcon <> -1 Then
                        If i < MoveIcon And i >= MoveOverIcon And MoveIcon > MoveOverIcon Then 'destra
                            If i = IconEnd Then
                                Offset = Utility.SlideTo(New Point(.MovePosition.X, .MovePosition.Y), New Point(m_Position.Width + SpaceForIcon.Width, .MovePosition.Y), MoveSpeed)
                            Else
                                Offset = Utility.SlideTo(New Point(.MovePosition.X, .MovePosition.Y), New Point(Config.SettingsOps.Icons(i + 1).Position.X, Config.SettingsOps.Icons(i + 1).Position.Y), MoveSpeed)
                            End If
                        ElseIf i > MoveIcon And i <= MoveOverIcon And MoveIcon < MoveOverIcon Then 'sinistra
                            If i = IconStart Then
                                Offset = Utility.SlideTo(New Point(.MovePosition.X, .MovePosition.Y), New Point(-SpaceForIcon.Width, .MovePosition.Y), MoveSpeed)
                            Else
                                Offset = Utility.SlideTo(New Point(.MovePosition.X, .MovePosition.Y), New Point(Config.SettingsOps.Icons.Item(i - 1).Position.X, Config.SettingsOps.Icons.Item(i - 1).Position.Y), MoveSpeed)
                            End If
                        Else
                            Offset = Utility.SlideTo(New Point(.MovePosition.X, .MovePosition.Y), New Point(.Position.X, .Position.Y), MoveSpeed)
                        End If
                    Else
                        Offset = Utility.SlideTo(New Point(.MovePosition.X, .MovePosition.Y), .Position.Location, MoveSpeed)
                    End If
                    ' MovePosition keeps the accumulated slide between frames, so the animation
                    ' continues across calls.
                    .MovePosition = New Rectangle(.MovePosition.X + Offset.X, .MovePosition.Y + Offset.Y, .MovePosition.Width, .MovePosition.Height)
                    RectIcon = .MovePosition
                End If


                ' The page offset is applied after choosing the slot, so a dragged or jumping page
                ' moves all its icons together.
                RectIcon.Offset(PosPage.X, PosPage.Y)

                ' The held icon is skipped because Draw paints it on top. An icon is drawn only if
                ' its left or right edge lies strictly inside the view; And binds tighter than Or
                ' here.
                If MoveIcon <> i AndAlso (RectIcon.Left > 0 And RectIcon.Left < m_Position.Width Or RectIcon.Right > 0 And RectIcon.Right < m_Position.Width) Then

                    ' The caption is centred under the icon with a 2/DimScale gap, and its corner
                    ' pixel is used as the transparent key.
                    If ShowNameIcons AndAlso .BitmapName IsNot Nothing Then
                        Dim RectName As New Rectangle(RectIcon.Left + ((RectIcon.Width - (.BitmapName.Width)) / 2), RectIcon.Bottom + (2 / Config.DimScale), .BitmapName.Width, .BitmapName.Height)

                        Config.ia.SetColorKey(.BitmapName.GetPixel(0, 0), .BitmapName.GetPixel(0, 0))
                        g.DrawImage(.BitmapName, RectName, 0, 0, .BitmapName.Width, .BitmapName.Height, GraphicsUnit.Pixel, Config.ia)

                    End If

                    ' Press feedback shrinks the icon by 10% per side, but only when PushIcons is
                    ' on, the icon has a link and no menu or mode is active; SmallIcons tells
                    ' DrawNotify about the smaller rectangle.
                    If Config.PushIcons AndAlso IconClicked >= 0 AndAlso IconClicked = i AndAlso .Link <> String.Empty AndAlso Not ShowMenu AndAlso Not AddActive AndAlso Not EditActive AndAlso Not MoveActive AndAlso Not DelActive Then
                        RectIcon.Inflate(-RectIcon.Width * 0.1, -RectIcon.Height * 0.1)
                        SmallIcons = True
                    End If

                    ' Icons without an image fall back to the contact image for "call:" links and
                    ' to the default image otherwise, each with its own colour key.
                    If .BitmapImage Is Nothing Then

                        If .Link.ToLower.StartsWith("call:") Then
                            Config.ia.SetColorKey(ColDefContact, ColDefContact)
                            g.DrawImage(DefaultContact, RectIcon, 0, 0, DefaultContact.Width, DefaultContact.Height, GraphicsUnit.Pixel, Config.ia)
                        Else
                            Config.ia.SetColorKey(ColDefIcon, ColDefIcon)
                            g.DrawImage(DefaultIcon, RectIcon, 0, 0, DefaultIcon.Width, DefaultIcon.Height, GraphicsUnit.Pixel, Config.ia)
                        End If
                    Else
                        Config.ia.SetColorKey(.TraspColor, .TraspColor)
                        g.DrawImage(.BitmapImage, RectIcon, 0, 0, .BitmapImage.Width, .BitmapImage.Height, GraphicsUnit.Pixel, Config.ia)
                    End If
                    Utility.DrawNotify(g, .Type, RectIcon, SmallIcons)

                    ' In edit and delete modes a marker image is centred over each icon.
                    If EditActive Then
                        Dim RectEditIcon As New Rectangle(RectIcon.Left + ((RectIcon.Width - EditIcon.Width) \ 2), RectIcon.Top + ((RectIcon.Height - EditIcon.Height) \ 2), EditIcon.Width, EditIcon.Height)
                        Config.ia.SetColorKey(ColEdit, ColEdit)
                        g.DrawImage(EditIcon, RectEditIcon, 0, 0, EditIcon.Width, EditIcon.Height, GraphicsUnit.Pixel, Config.ia)
                    End If
                    If DelActive Then
                        Dim RectDelIcon As New Rectangle(RectIcon.Left + ((RectIcon.Width - DelIcon.Width) \ 2), RectIcon.Top + ((RectIcon.Height - DelIcon.Height) \ 2), DelIcon.Width, DelIcon.Height)
                        Config.ia.SetColorKey(ColDel, ColDel)
                        g.DrawImage(DelIcon, RectDelIcon, 0, 0, DelIcon.Width, DelIcon.Height, GraphicsUnit.Pixel, Config.ia)
                    End If

                End If


            End With

        Next


    End Sub

    ''' <summary>
    ''' Eases the drag offset back to 0 by AnimationsSpeed per call, while no finger is down or an
    ''' icon is held. Example: 100 with speed 40 goes 60, 20, 0. MouseUp converts a long swipe into
    ''' the neighbour page's offset, so this easing completes the page turn.
    ''' </summary>
    Sub Tick()

        If MouseIni.IsEmpty Or Not MovePoint.IsEmpty Then
            If PagePos.X > 0 Then
                If Math.Abs(PagePos.X) > Config.AnimationsSpeed Then
                    PagePos.X -= Config.AnimationsSpeed
                Else
                    PagePos.X = 0
                End If
            ElseIf PagePos.X < 0 Then
                If Math.Abs(PagePos.X) > Config.AnimationsSpeed Then
                    PagePos.X += Config.AnimationsSpeed
                Else
                    PagePos.X = 0
                End If
            End If
        End If

    End Sub

    Sub KeyDown(ByVal KeyCode As System.Windows.Forms.Keys)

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
    ''' Hit-tests only the active page's icons against their unshifted Position and returns the
    ''' first match or -1. It also resets IconClicked to -1 as a side effect. Example: 16 per page
    ''' on page 2 with 20 icons scans 16..19.
    ''' </summary>
    Private Function GetOverIcon(ByVal PosMouse As Point) As Int32

        IconClicked = -1
        Dim IconEnd As Int32 = PageActive * NumIconsXPage
        If IconEnd > Config.SettingsOps.Icons.Count Then IconEnd = Config.SettingsOps.Icons.Count
        If IconEnd > 0 Then
            For i As Int32 = (PageActive - 1) * NumIconsXPage To IconEnd - 1

                If Config.SettingsOps.Icons.Item(i).Position.Contains(PosMouse.X, PosMouse.Y) Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Records the press point and clears any previous move state. In move mode, pressing an icon
    ''' picks it up; otherwise the icon under the finger is marked as pressed.
    ''' </summary>
    Sub MouseDown(ByVal MousePos As Point)

        MouseIni = MousePos
        MoveIcon = -1
        MoveOverIcon = -1
        MovePoint = Nothing
        Dim IconOv As Int32 = GetOverIcon(MousePos)
        If MoveActive AndAlso IconOv >= 0 Then
            MoveIcon = IconOv
            MovePoint = MousePos
        Else
            IconClicked = IconOv
        End If

    End Sub

    ''' <summary>
    ''' Ends a press. A swipe is resolved into a page change first. After that comes either menu
    ''' handling, opening the menu, or a tap on an icon that edits, reorders, deletes or launches
    ''' it, depending on the active mode.
    ''' </summary>
    Sub MouseUp(ByVal MousePos As Point)

        MouseIni = Nothing

        IconClicked = -1
        ' While the icon area is shifted from the origin, the release is ignored apart from
        ' clearing the press.
        If m_Position.X <> 0 Or m_Position.Y <> 0 Then Exit Sub

        ' A swipe beyond a third of the width turns the page and converts the offset so the new
        ' page continues from where it is. Example: width 240 and PagePos.X -100 become 140 on the
        ' next page, and Tick then slides it to 0.
        Dim minmove As Int32 = m_Position.Width \ 3
        If PagePos.X < -minmove Then
            If PageActive <> NumPages Then
                PagePos.X = m_Position.Width + PagePos.X
                PageActive += 1
                If PageActive > NumPages Then PageActive = NumPages
            End If
        ElseIf PagePos.X > minmove Then
            If PageActive <> 1 Then
                PagePos.X = -(m_Position.Width - PagePos.X)
                PageActive -= 1
                If PageActive < 1 Then PageActive = 1
            End If
        End If

        ' A tap inside the open menu activates the item hit; Edit, Move and Delete need at least
        ' one icon. A tap outside only closes the menu, and Config.MenuPushed2 is cleared whenever
        ' the menu closes.
        If ShowMenu Then
            RectSelMenu = Nothing
            If RectBackMenu.Contains(MousePos) Then
                If RectAdd.Contains(MousePos) Then
                    AddActive = True
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf Config.SettingsOps.Icons.Count > 0 And RectEdit.Contains(MousePos) Then
                    EditActive = True
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf Config.SettingsOps.Icons.Count > 0 And RectMove.Contains(MousePos) Then
                    MoveActive = True
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf Config.SettingsOps.Icons.Count > 0 And RectDel.Contains(MousePos) Then
                    DelActive = True
                    ShowMenu = False
                    Config.MenuPushed2 = False
                ElseIf RectSettings.Contains(MousePos) Then 'Settings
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

        ElseIf Config.MenuPushed2 Then
            ShowMenu = True
        ElseIf Math.Abs(PagePos.X) >= 0 And Math.Abs(PagePos.X) <= (10 / Config.DimScale) Then
            IconClicked = GetOverIcon(MousePos)
            If IconClicked >= 0 Then
                If EditActive Then
                    ' The edit dialog is maximized unless TaskBar is set, the input panel is shown
                    ' around it, and afterwards the caption is rebuilt because the name may have
                    ' changed.
                    Using myedit As New IconEdit
                        myedit.IDIcon = IconClicked
                        If Config.TaskBar Then
                            myedit.WindowState = FormWindowState.Normal
                        Else
                            myedit.WindowState = FormWindowState.Maximized
                        End If
                        Utility.ShowSIP()
                        myedit.ShowDialog()
                        Utility.HideSIP()
                        If ShowNameIcons Then DrawBitmapName(IconClicked)
                    End Using
                    IconClicked = -1
                ElseIf MoveActive Then
                    ' Dropping the held icon on another one reorders the list, with the first
                    ' argument moved up by one when dropping forward. Example: from 2 onto 5 calls
                    ' MoveIcon(6, 2), and from 5 onto 2 calls MoveIcon(2, 5). The list is then
                    ' saved and rebuilt; dropping on itself only cancels.
                    If MoveIcon >= 0 Then
                        If MoveIcon <> IconClicked Then
                            If MoveIcon > IconClicked Then
                                Config.SettingsOps.MoveIcon(IconClicked, MoveIcon)
                            Else
                                Config.SettingsOps.MoveIcon(IconClicked + 1, MoveIcon)
                            End If
                            Config.SettingsOps.Save()
                            MoveIcon = -1
                            MoveOverIcon = -1
                            MovePoint = Nothing
                            InitializeIcons()
                        Else
                            MoveIcon = -1
                            MoveOverIcon = -1
                            MovePoint = Nothing
                        End If
                    End If
                    IconClicked = -1
                ElseIf DelActive Then
                    ' Deletion asks for confirmation, frees the icon's bitmaps, removes and saves
                    ' it, and rebuilds the pages. If the active page no longer exists, it moves to
                    ' the last page at offset -Width so Tick slides that page in from the left.
                    If MessageBox.Show("Are you sure to delete """ & Config.SettingsOps.Icons.Item(IconClicked).Name & """ ?", "Request confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        With Config.SettingsOps.Icons.Item(IconClicked)
                            Utility.DestroyBmp(.BitmapImage)
                            Utility.DestroyBmp(.BitmapName)
                        End With
                        Config.SettingsOps.RemoveIcon(IconClicked)
                        Config.SettingsOps.Save()
                        InitializeIcons()
                        If PageActive > NumPages Then
                            PageActive = NumPages
                            PagePos.X = -m_Position.Width
                        End If
                    End If
                    IconClicked = -1
                Else
                    ' An empty link does nothing. A "Phone" icon with missed calls uses the
                    ' HomePhoneMissLink setting instead. With OpenAnimation on, the link is stored
                    ' in Config and OpenAnim is set rather than starting it here; otherwise the
                    ' program starts at once with the lower-cased link.
                    With Config.SettingsOps.Icons.Item(IconClicked)
                        If .Link <> String.Empty Then

                            If .OpenAnimation Then
                                DrawBmp()
                                Config.OpenAnim = True
                                If .Type = "Phone" AndAlso Microsoft.WindowsMobile.Status.SystemState.PhoneMissedCalls > 0 Then
                                    Config.Link = Config.SettingsOps.GetSetting("HomePhoneMissLink")
                                    Config.LinkArgs = String.Empty
                                Else
                                    Config.Link = .Link.ToLower
                                    Config.LinkArgs = .LinkArgs
                                End If
                                Config.OpenAnimColor = New SolidBrush(.OpenAnimationColor)
                            ElseIf .Type = "Phone" AndAlso Microsoft.WindowsMobile.Status.SystemState.PhoneMissedCalls > 0 Then
                                Utility.StartProgram(Config.SettingsOps.GetSetting("HomePhoneMissLink"), "")
                            Else
                                Utility.StartProgram(.Link.ToLower, .LinkArgs)
                            End If
                        End If
                    End With
                    IconClicked = -1
                End If
            Else
                ' Releasing over empty space in move mode drops the held icon without reordering.
                If MoveActive AndAlso MoveIcon >= 0 Then
                    MoveIcon = -1
                    MoveOverIcon = -1
                    MovePoint = Nothing
                End If
            End If
        End If

    End Sub

End Class
