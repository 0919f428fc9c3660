' Shows a scrollable, touch-driven picker with tabs for the files of one folder, the phone numbers
' of Pocket Outlook contacts, and the entries picked so far. CreateList fills ListRows for the
' current TypeList and gives each row a rectangle in list coordinates. Draw paints the rows,
' scrollbar, tab bar and path strip, shifted by the shared PosYList offset. MouseDown, MouseMove
' and MouseUp turn drags into offset changes and taps into navigation or selection, and Tick,
' called repeatedly by the host, moves PosYList toward DestYList and lets fling momentum die down.
' Picks are kept in AddedRows as "File: path" or "Contact: name|number" strings that Draw and
' MouseUp match by exact text. CreateList must have run before Draw or any mouse handler, since
' all of them read ListRows.
Imports Microsoft.WindowsMobile.PocketOutlook

Public Class ScrollList
    Implements IDisposable

    ''' <summary>
    ''' Only its Width and Height are used for drawing; MouseUp and LoadIcon both bail out unless X
    ''' and Y are both 0.
    ''' </summary>
    Private m_Position As Rectangle
    Property Position() As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal Value As Rectangle)
            m_Position = Value
        End Set
    End Property
    Private m_DestPosition As Rectangle
    Property DestPosition() As Rectangle
        Get
            Return m_DestPosition
        End Get
        Set(ByVal Value As Rectangle)
            m_DestPosition = Value
        End Set
    End Property

    ''' <summary>
    ''' Target of DrawBmp, so it must be assigned before DrawBmp is called.
    ''' </summary>
    Private m_ScrollListBmp As Bitmap
    Property ScrollListBmp() As Bitmap
        Get
            Return m_ScrollListBmp
        End Get
        Set(ByVal Value As Bitmap)
            m_ScrollListBmp = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared selection store; an entry's exact text decides whether a row is drawn as selected and
    ''' whether a tap adds or removes it.
    ''' </summary>
    Private m_AddedRows As List(Of String)
    Public Property AddedRows() As List(Of String)
        Get
            Return m_AddedRows
        End Get
        Set(ByVal Value As List(Of String))
            m_AddedRows = Value
        End Set
    End Property

    ''' <summary>
    ''' One of "Files", "Contacts" or "Added" picks the branch in CreateList, Draw and MouseUp; any
    ''' other value, including empty, yields an empty list.
    ''' </summary>
    Private TypeList As String
    Private PathFiles As String

    Public FilesActive As Boolean
    Public ContactsActive As Boolean
    ''' <summary>
    ''' When False, each new pick clears AddedRows first, so at most one entry stays selected.
    ''' </summary>
    Public MultipleSelection As Boolean
    ''' <summary>
    ''' Matched by substring against the lowercased extension, so ".jpg.png" admits ".jpg" and
    ''' ".png"; empty admits every file that has an extension.
    ''' </summary>
    Public ShowExts As String
    Public ColBack As SolidBrush
    Public ColRow As SolidBrush
    Public ColAltRow As SolidBrush
    Public ColSelRow As SolidBrush

    Public ColFntTop As SolidBrush
    Public ColFntTopDisabled As SolidBrush
    Public ColFntTopShadow As SolidBrush
    Public ColFntBottom As SolidBrush
    Public ColFntBottomShadow As SolidBrush
    Public ColTop As SolidBrush
    Public ColBottom As SolidBrush

    Public Title As String
    Private RowSize As Size
    Private IconSize As Size
    Private FntRow As Font
    Private FntRowBold As Font
    ''' <summary>
    ''' Keys set the display order: the Files rows are prefixed "0|", "1|" or "2|", Contacts rows
    ''' use "name|type", and Added rows use a zero-padded index; values are MyFile, MyContact or
    ''' Rectangle respectively.
    ''' </summary>
    Private ListRows As SortedList(Of String, Object)
    Private ListRect As Rectangle
    ''' <summary>
    ''' Current scroll offset: a row stored at list Y is drawn at Y + PosYList - ListRect.Top, so
    ''' PosYList equal to ListRect.Top means unscrolled.
    ''' </summary>
    Private PosYList As Integer
    ''' <summary>
    ''' Offset that Tick animates PosYList toward, clamped so the list never scrolls past its first
    ''' or last row.
    ''' </summary>
    Private DestYList As Integer
    ''' <summary>
    ''' Rectangle of the final row laid out; its Bottom is the list's total extent for the scroll
    ''' clamp in Tick and the guard in MouseMove.
    ''' </summary>
    Private LastRect As Rectangle
    Private PathFilesRect As Rectangle
    ''' <summary>
    ''' Rows that fit on screen; lists no longer than this get no scrollbar and ignore drags.
    ''' </summary>
    Private NumRowsScreen As Integer

    Private btnCancel As Bitmap
    Private bmpUp As Bitmap
    Private bmpDir As Bitmap
    Private bmpUnk As Bitmap
    Private bmpExe As Bitmap
    Private bmpHtm As Bitmap
    Private bmpImm As Bitmap
    Private bmpLib As Bitmap
    Private bmpMov As Bitmap
    Private bmpSnd As Bitmap
    Private bmpTxt As Bitmap
    Private bmpZip As Bitmap
    Private TopBar As Bitmap
    Private TopBarPushed As Bitmap

    ''' <summary>
    ''' Last sampled drag point; reset to Point.Empty on release, which Tick treats as "finger up,
    ''' apply momentum".
    ''' </summary>
    Private MouseIni As Point
    ''' <summary>
    ''' Sample before MouseIni, so MouseUp can measure the last drag step.
    ''' </summary>
    Private MousePrec As Point
    Private MouseMoved As Boolean
    ''' <summary>
    ''' Fling velocity in pixels per tick, added to DestYList by Tick and reduced by about a tenth
    ''' each time.
    ''' </summary>
    Private MouseMovedPosY As Single

    ''' <summary>
    ''' Hit and draw areas of the tab bar; rectOthers is drawn as a blank tab and has no tap
    ''' handling.
    ''' </summary>
    Private rectFiles As Rectangle
    Private rectContacts As Rectangle
    Private rectOthers As Rectangle
    Private rectAdded As Rectangle


    ''' <summary>
    ''' Releases every bitmap through Utility.DestroyBmp and empties both lists; the brushes and
    ''' fonts are not touched here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Utility.DestroyBmp(m_ScrollListBmp)
        Utility.DestroyBmp(btnCancel)
        Utility.DestroyBmp(bmpUp)
        Utility.DestroyBmp(bmpDir)
        Utility.DestroyBmp(bmpUnk)
        Utility.DestroyBmp(bmpExe)
        Utility.DestroyBmp(bmpHtm)
        Utility.DestroyBmp(bmpImm)
        Utility.DestroyBmp(bmpLib)
        Utility.DestroyBmp(bmpMov)
        Utility.DestroyBmp(bmpSnd)
        Utility.DestroyBmp(bmpTxt)
        Utility.DestroyBmp(bmpZip)
        Utility.DestroyBmp(TopBar)
        Utility.DestroyBmp(TopBarPushed)

        m_Position = Nothing
        m_DestPosition = Nothing
        m_AddedRows.Clear()

        ListRows.Clear()

    End Sub

    ''' <summary>
    ''' Paints the whole control in order: rows, scrollbar, title, tabs, then the bottom strip, so
    ''' later parts cover any row that overlaps them.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics)

        g.Clear(ColBack.Color)
        ' Toggled for every row before the visibility test, so the stripe colour follows the row
        ' index rather than screen position and stays stable while scrolling.
        Dim ColRowTmp As SolidBrush = ColRow

        Select Case TypeList
            Case "Files"
                Dim ItemMyFile As MyFile
                Dim RectTmp As Rectangle
                Dim FileName As String
                Dim SelMyFile As Boolean
                Dim SizeSt As Size
                For Each ItemMyFile In ListRows.Values
                    RectTmp = ItemMyFile.Rect
                    ' Example: a row stored at Top 140 with ListRect.Top 40 and PosYList -60 is
                    ' offset by -100 and drawn at 40.
                    RectTmp.Offset(0, PosYList - ListRect.Top)
                    If RectTmp.Top > ListRect.Bottom Then Exit For

                    If ColRowTmp.Color <> ColRow.Color Then
                        ColRowTmp = ColRow
                    Else
                        ColRowTmp = ColAltRow
                    End If

                    ' A row is drawn if either its top-left or its bottom-right corner falls in
                    ' ListRect, so partly visible rows at both edges are painted.
                    If ListRect.Contains(RectTmp.Left, RectTmp.Top) Or ListRect.Contains(RectTmp.Right - 1, RectTmp.Bottom) Then
                        SelMyFile = AddedRows.Contains("File: " & ItemMyFile.FullPath)
                        If SelMyFile Then
                            g.FillRectangle(ColSelRow, RectTmp)
                        Else
                            g.FillRectangle(ColRowTmp, RectTmp)
                        End If

                        FileName = ItemMyFile.Name
                        SizeSt = g.MeasureString(FileName, FntRow).ToSize

                        If Not ItemMyFile.Icon Is Nothing Then
                            ' Centres the icon in a left column 80/DimScale wide; with DimScale 1
                            ' and a 32-wide icon it lands at x = 24, and the name starts at x =
                            ' 80.
                            Dim RectI As New Rectangle((80 / Config.DimScale - IconSize.Width) / 2, RectTmp.Top + (RectTmp.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                            ' Equal low and high keys make exactly the icon's IconTrasp colour
                            ' transparent when drawn through these ImageAttributes.
                            Config.ia.SetColorKey(ItemMyFile.IconTrasp, ItemMyFile.IconTrasp)
                            g.DrawImage(ItemMyFile.Icon, RectI, 0, 0, ItemMyFile.Icon.Width, ItemMyFile.Icon.Height, GraphicsUnit.Pixel, Config.ia)
                        End If

                        Utility.WriteShadowText(g, FileName, FntRow, Config.brsBlack, Config.brsWhite, 80 / Config.DimScale, RectTmp.Top + (RectTmp.Height - SizeSt.Height) / 2, 0, 0)

                        If SelMyFile Then
                            Config.ia.SetColorKey(btnCancel.GetPixel(0, 0), btnCancel.GetPixel(0, 0))
                            ' The cancel mark sits IconSize.Width plus 10/DimScale in from the
                            ' list's right edge, vertically centred in the row.
                            Dim rectBtn As New Rectangle(ListRect.Right - IconSize.Width - 10 / Config.DimScale, RectTmp.Top + (RectTmp.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                            g.DrawImage(btnCancel, rectBtn, 0, 0, btnCancel.Width, btnCancel.Height, GraphicsUnit.Pixel, Config.ia)
                        End If
                    End If
                Next

            Case "Contacts"
                Dim ItemContact As MyContact
                Dim RectTmp As Rectangle
                Dim NumberSt As Size
                Dim SelContact As Boolean
                For Each ItemContact In ListRows.Values
                    RectTmp = ItemContact.Rect
                    RectTmp.Offset(0, PosYList - ListRect.Top)
                    If RectTmp.Top > ListRect.Bottom Then Exit For

                    If ColRowTmp.Color <> ColRow.Color Then
                        ColRowTmp = ColRow
                    Else
                        ColRowTmp = ColAltRow
                    End If

                    If ListRect.Contains(RectTmp.Left, RectTmp.Top) Or ListRect.Contains(RectTmp.Right - 1, RectTmp.Bottom) Then
                        ' Must be built exactly as MouseUp builds it, or selected contacts will
                        ' not show as selected.
                        SelContact = AddedRows.Contains("Contact: " & ItemContact.Name & "|" & ItemContact.Number)
                        If SelContact Then
                            g.FillRectangle(ColSelRow, RectTmp)
                        Else
                            g.FillRectangle(ColRowTmp, RectTmp)
                        End If
                        Utility.WriteShadowText(g, ItemContact.Name, FntRowBold, Config.brsBlack, Config.brsWhite, 20 / Config.DimScale, RectTmp.Top, 0, 0)

                        ' The name's height places the "type  number" line directly under the bold
                        ' name.
                        NumberSt = g.MeasureString(ItemContact.Name, FntRowBold).ToSize

                        Utility.WriteShadowText(g, ItemContact.TypeN & "  " & ItemContact.Number, FntRow, Config.brsBlack, Config.brsWhite, 20 / Config.DimScale, RectTmp.Top + NumberSt.Height, 0, 0)

                        If SelContact Then
                            Config.ia.SetColorKey(btnCancel.GetPixel(0, 0), btnCancel.GetPixel(0, 0))
                            Dim rectBtn As New Rectangle(ListRect.Right - IconSize.Width - 10 / Config.DimScale, RectTmp.Top + (RectTmp.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                            g.DrawImage(btnCancel, rectBtn, 0, 0, btnCancel.Width, btnCancel.Height, GraphicsUnit.Pixel, Config.ia)
                        End If
                    End If
                Next

            Case "Added"
                Dim RectTmp As Rectangle
                For i As Integer = 0 To ListRows.Count - 1
                    ' Added rows are stored as bare rectangles; the text comes from the key at the
                    ' same index.
                    RectTmp = CType(ListRows.Values(i), Rectangle)
                    RectTmp.Offset(0, PosYList - ListRect.Top)
                    If RectTmp.Top > ListRect.Bottom Then Exit For

                    If ColRowTmp.Color <> ColRow.Color Then
                        ColRowTmp = ColRow
                    Else
                        ColRowTmp = ColAltRow
                    End If

                    If ListRect.Contains(RectTmp.Left, RectTmp.Top) Or ListRect.Contains(RectTmp.Right - 1, RectTmp.Bottom) Then
                        g.FillRectangle(ColRowTmp, RectTmp)

                        ' Keys look like "001 - File: \My Documents\a.txt"; the first hyphen is
                        ' the one after the index digits, because the index holds digits only.
                        Dim TitleRow As String = ListRows.Keys(i).ToString.Trim
                        Dim IndHyp As Integer = TitleRow.IndexOf("-")
                        Dim TitleRow2 As String = TitleRow
                        If IndHyp >= 0 Then
                            IndHyp += 1
                            TitleRow2 = TitleRow.Substring(IndHyp, TitleRow.Length - IndHyp).Trim
                        End If

                        ' First line shows the part before the first colon, e.g. "001 - File"; the
                        ' second line shows the part after it, e.g. "\My Documents\a.txt" or
                        ' "Name|Number".
                        Utility.WriteShadowText(g, TitleRow.Split(":")(0), FntRow, Config.brsBlack, Config.brsWhite, 20 / Config.DimScale, RectTmp.Top, 0, 0)
                        Dim TitleRow3 As String = TitleRow.Split(":")(1).Trim
                        ' Keeps the tail, where the file name is: a 40-character value becomes
                        ' "..." plus its last 25 characters, 28 characters in all.
                        If TitleRow3.Length > 28 Then
                            TitleRow3 = "..." & TitleRow3.Substring(TitleRow3.Length - 25, 25)
                        End If

                        Dim SizeRow As Size = g.MeasureString(TitleRow, FntRow).ToSize
                        Utility.WriteShadowText(g, TitleRow3, FntRow, Config.brsBlack, Config.brsWhite, 40 / Config.DimScale, RectTmp.Top + SizeRow.Height, 0, 0)

                        Config.ia.SetColorKey(btnCancel.GetPixel(0, 0), btnCancel.GetPixel(0, 0))
                        Dim RectI As New Rectangle(ListRect.Right - IconSize.Width - 10 / Config.DimScale, RectTmp.Top + (RectTmp.Height - IconSize.Height) / 2, IconSize.Width, IconSize.Height)
                        g.DrawImage(btnCancel, RectI, 0, 0, btnCancel.Width, btnCancel.Height, GraphicsUnit.Pixel, Config.ia)
                    End If
                Next
        End Select

        ' Bar length is ListRect.Height divided by the row count; with height 400 and 20 rows it
        ' is 20.
        If Not ListRows Is Nothing AndAlso ListRows.Count > NumRowsScreen Then
            'Scrollbar
            Dim LenBar As Integer = ListRect.Height / ListRows.Count
            Dim NewPosYList As Integer
            If PosYList < ListRect.Top Then
                NewPosYList = Math.Abs(PosYList - ListRect.Top)
            Else
                NewPosYList = 0
            End If
            ' Scrolled distance as a percentage of the scrollable range: with 20 rows of 40, a
            ' list height of 400 and a bar of 20, the range is 800 - 400 + 20 = 420, so a scroll
            ' of 210 gives 50 and the bar top sits 200 below ListRect.Top.
            Dim MovePercent As Integer = NewPosYList * 100 / (ListRows.Count * RowSize.Height - ListRect.Height + LenBar)
            Dim PosYBar As Integer = ListRect.Top + MovePercent * ListRect.Height / 100
            ' Clamps the bar so its end never passes the bottom of the list area.
            If PosYBar + LenBar > ListRect.Bottom Then PosYBar = ListRect.Bottom - LenBar
            Using PenBar As New Pen(Color.Black, 10 / Config.DimScale)
                g.DrawLine(PenBar, m_Position.Width - 2 / Config.DimScale, PosYBar, m_Position.Width - 2 / Config.DimScale, PosYBar + LenBar)
            End Using
        End If

        If Title <> String.Empty Then
            g.FillRectangle(ColTop, 0, 0, m_Position.Width, 40 / Config.DimScale)
            Utility.WriteShadowText(g, Title.ToUpper, FntRow, ColFntBottom, ColFntBottomShadow, New Rectangle(0, 0, m_Position.Width, 40 / Config.DimScale), 0, 2 / Config.DimScale, "Center", "Center")
        End If

        ' The active tab uses the pushed image and, below, a bold font; a disabled tab keeps its
        ' image but gets the disabled text brush.
        If TypeList = "Files" Then
            g.DrawImage(TopBarPushed, rectFiles.Left, rectFiles.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectFiles.Left, rectFiles.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If
        If TypeList = "Contacts" Then
            g.DrawImage(TopBarPushed, rectContacts.Left, rectContacts.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectContacts.Left, rectContacts.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If
        g.DrawImage(TopBar, rectOthers.Left, rectOthers.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        If TypeList = "Added" Then
            g.DrawImage(TopBarPushed, rectAdded.Left, rectAdded.Top, New Rectangle(0, 0, TopBarPushed.Width, TopBarPushed.Height), GraphicsUnit.Pixel)
        Else
            g.DrawImage(TopBar, rectAdded.Left, rectAdded.Top, New Rectangle(0, 0, TopBar.Width, TopBar.Height), GraphicsUnit.Pixel)
        End If

        Utility.WriteShadowText(g, "Files", CType(IIf(TypeList = "Files", FntRowBold, FntRow), Font), CType(IIf(FilesActive, ColFntTop, ColFntTopDisabled), SolidBrush), ColFntTopShadow, rectFiles, 0, 2 / Config.DimScale, "Center", "Center")
        Utility.WriteShadowText(g, "Contacts", CType(IIf(TypeList = "Contacts", FntRowBold, FntRow), Font), CType(IIf(ContactsActive, ColFntTop, ColFntTopDisabled), SolidBrush), ColFntTopShadow, rectContacts, 0, 2 / Config.DimScale, "Center", "Center")
        ' The selection tab is labelled only in multiple-selection mode with at least one pick,
        ' the same condition MouseUp checks before it accepts a tap there.
        If MultipleSelection And AddedRows.Count > 0 Then
            Utility.WriteShadowText(g, "Sel.(" & AddedRows.Count & ")", CType(IIf(TypeList = "Added", FntRowBold, FntRow), Font), ColFntTop, ColFntTopShadow, rectAdded, 0, 2 / Config.DimScale, "Center", "Center")
        End If

        ' Bottom strip below the list; for Files it carries the current path, which MouseUp treats
        ' as an "up one level" button.
        g.FillRectangle(ColBottom, 0, ListRect.Bottom, m_Position.Width, m_Position.Height - ListRect.Bottom)

        If TypeList = "Files" Then
            Dim PathFilesBot As String = PathFiles
            ' Paths over 36 characters become "..." plus the last 33, so the shown text stays at
            ' 36 characters.
            If PathFilesBot.Length > 36 Then
                PathFilesBot = "..." & PathFiles.Substring(PathFiles.Length - 33, 33)
            End If
            Utility.WriteShadowText(g, PathFilesBot, FntRow, ColFntBottom, ColFntBottomShadow, PathFilesRect.X, PathFilesRect.Y, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Renders into ScrollListBmp through a Graphics that is disposed as soon as drawing ends.
    ''' </summary>
    Public Sub DrawBmp()
        Using g As Graphics = Graphics.FromImage(m_ScrollListBmp)
            Draw(g)
        End Using
    End Sub

    ''' <summary>
    ''' An empty argument keeps the current TypeList or PathFiles, so CreateList("", "") rebuilds
    ''' the same view; the caller resets PosYList and DestYList afterwards.
    ''' </summary>
    Public Sub CreateList(ByVal NewTypeList As String, ByVal NewPathFiles As String)
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()

        ' A new SortedList replaces the old one each time, so rows never carry over between views.
        If Not ListRows Is Nothing Then ListRows.Clear()
        ListRows = New SortedList(Of String, Object)

        If NewTypeList <> String.Empty Then TypeList = NewTypeList
        If NewPathFiles <> String.Empty Then PathFiles = NewPathFiles

        Select Case TypeList
            Case "Files"
                If PathFiles = String.Empty Then PathFiles = "\"
                Dim ParentDir As String = PathFiles
                ' Any error from here to On Error GoTo 0, such as an unreadable folder or a
                ' duplicate key, skips only the failing statement; a duplicate key therefore just
                ' drops that row.
                On Error Resume Next
                ParentDir = Utility.GetParentDir(PathFiles)
                ' The "0|" prefix sorts these navigation rows above the directories ("1|") and
                ' files ("2|"); Type 0 and 1 rows open their FullPath when tapped.
                If PathFiles <> "\" Then
                    Dim m1 As New MyFile(0, "\", "\")
                    m1.Icon = bmpUp
                    ListRows.Add("0|" & m1.FullPath, m1)
                End If
                ' ParentDir equal to PathFiles means there is no higher level; when the parent is
                ' the root, its key matches the root row's and that Add fails and is skipped.
                If ParentDir <> PathFiles Then
                    Dim m2 As New MyFile(0, ParentDir, "..")
                    m2.Icon = bmpUp
                    ListRows.Add("0|" & m2.FullPath, m2)
                End If
                ' Adds a shortcut to the Start Menu folder unless the current path is already
                ' inside it.
                If Not PathFiles.StartsWith(System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)) Then
                    Dim m3 As New MyFile(0, System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu), "Windows Programs ->")
                    m3.Icon = bmpDir
                    ListRows.Add("0|" & m3.FullPath, m3)
                End If
                ' Directory keys use the raw path while the MyFile receives the normalized one, so
                ' sorting follows the names as returned by GetDirectories.
                Dim DirList As String() = System.IO.Directory.GetDirectories(PathFiles)
                For Each Dire As String In DirList
                    ' Mono lists paths with "/" as their last separator ("\/name", "\tmp/a"): "\name"
                    ' and "\tmp\a" are kept, so FullPath, the path line and GetParentDir agree.
                    Dim m As New MyFile(1, Dire.Replace("\/", "\").Replace("/", "\"))
                    m.Icon = bmpDir
                    ListRows.Add("1|" & Dire, m)
                Next
                ' Files in \windows are listed only when the ScrollListWindows setting is on;
                ' directories there are always listed.
                If PathFiles.ToLower = "\windows" AndAlso Config.SettingsOps.GetSetting("ScrollListWindows") = True Then
                    Dim FilesList As String() = System.IO.Directory.GetFiles(PathFiles)
                    For Each Fil As String In FilesList
                        If System.IO.Path.GetExtension(Fil) <> String.Empty Then
                            ' Files without an extension are always skipped, whatever ShowExts
                            ' holds.
                            If ShowExts = String.Empty Or ShowExts.IndexOf(System.IO.Path.GetExtension(Fil).ToLower) >= 0 Then
                                Dim m As New MyFile(2, Fil)
                                SetIcon(m)
                                ListRows.Add("2|" & Fil, m)
                            End If
                        End If
                    Next
                ElseIf PathFiles.ToLower <> "\windows" Then
                    Dim FilesList As String() = System.IO.Directory.GetFiles(PathFiles)
                    For Each Fil As String In FilesList
                        If System.IO.Path.GetExtension(Fil) <> String.Empty Then
                            If ShowExts = String.Empty Or ShowExts.IndexOf(System.IO.Path.GetExtension(Fil).ToLower) >= 0 Then
                                Dim m As New MyFile(2, Fil.Replace("\/", "\").Replace("/", "\"))
                                SetIcon(m)
                                ListRows.Add("2|" & Fil, m)
                            End If
                        End If
                    Next
                End If
                On Error GoTo 0

                ' Layout must run after every Add, since SortedList order is only final once all
                ' rows are in.
                SetPosList()

                ' Icons load on a separate thread after layout, so the list shows placeholder
                ' icons first and later draws pick up the replacements.
                If CBool(Config.SettingsOps.GetSetting("ScrollListLoadIcons")) Then
                    Dim newThread As New System.Threading.Thread(AddressOf LoadIcon)
                    newThread.Start()
                End If

            Case "Contacts"
                On Error Resume Next
                ' The Outlook session is created once and kept in Config for later calls.
                If Config.OutSess Is Nothing Then Config.OutSess = New OutlookSession
                For Each mycontact As Contact In Config.OutSess.Contacts.Items
                    If mycontact.MobileTelephoneNumber <> String.Empty Then
                        ' One row per non-empty phone field; the "FileAs|type" key orders rows by
                        ' name, then by type label.
                        ListRows.Add(mycontact.FileAs & "|Mobile", New MyContact(mycontact.FileAs, "Mobile", mycontact.MobileTelephoneNumber))
                    End If
                    If mycontact.BusinessTelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Business", New MyContact(mycontact.FileAs, "Business", mycontact.BusinessTelephoneNumber))
                    End If
                    If mycontact.Business2TelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Business 2", New MyContact(mycontact.FileAs, "Business 2", mycontact.Business2TelephoneNumber))
                    End If
                    If mycontact.CarTelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Car", New MyContact(mycontact.FileAs, "Car", mycontact.CarTelephoneNumber))
                    End If
                    If mycontact.CompanyTelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Company", New MyContact(mycontact.FileAs, "Company", mycontact.CompanyTelephoneNumber))
                    End If
                    If mycontact.HomeTelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Home", New MyContact(mycontact.FileAs, "Home", mycontact.HomeTelephoneNumber))
                    End If
                    If mycontact.Home2TelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Home 2", New MyContact(mycontact.FileAs, "Home 2", mycontact.Home2TelephoneNumber))
                    End If
                    If mycontact.RadioTelephoneNumber <> String.Empty Then
                        ListRows.Add(mycontact.FileAs & "|Radio", New MyContact(mycontact.FileAs, "Radio", mycontact.RadioTelephoneNumber))
                    End If
                Next

                SetPosList()
                On Error GoTo 0

            Case "Added"
                PathFiles = String.Empty
                ' Added rows are laid out here, stacked from ListRect.Top, since SetPosList
                ' handles only Files and Contacts.
                Dim y As Integer = ListRect.Top
                For i As Integer = 0 To AddedRows.Count - 1
                    Dim m1 As New Rectangle(0, y, RowSize.Width, RowSize.Height)
                    ' Zero-padding keeps the sorted key order equal to AddedRows order: 1 gives
                    ' "001", 12 gives "012".
                    ListRows.Add(Right("000" & CStr(i + 1), 3) & " - " & AddedRows.Item(i), m1)
                    LastRect = m1
                    y = m1.Bottom
                Next

        End Select

        ' Restores the cursor that was switched to the wait cursor while the list loaded.
        Cursor.Current = Cursors.Default
        Cursor.Hide()

    End Sub

    ''' <summary>
    ''' Assigns a placeholder icon by lowercased extension; anything not listed gets bmpUnk.
    ''' </summary>
    Private Sub SetIcon(ByRef MyFil As MyFile)
        Select Case System.IO.Path.GetExtension(MyFil.Name).ToLower
            Case ".bmp", ".jpg", ".png", ".gif", ".tga", ".tif", ".tiff", ".jpeg", ".2bp"
                MyFil.Icon = bmpImm
            Case ".mp3", ".wav", ".mid", ".ac3", ".wma"
                MyFil.Icon = bmpSnd
            Case ".avi", ".mpg", ".mpeg", ".mp4", ".wmv", ".mov", ".3gp"
                MyFil.Icon = bmpMov
            Case ".txt", ".pdf", ".doc", ".log", ".xml", ".cfg", ".nfo", ".ini"
                MyFil.Icon = bmpTxt
            Case ".exe", ".lnk", ".bat", ".cmd", ".com"
                MyFil.Icon = bmpExe
            Case ".zip", ".tar", ".rar", ".jar", ".cab", ".jad"
                MyFil.Icon = bmpZip
            Case ".htm", ".asp", ".php", ".js"
                MyFil.Icon = bmpHtm
            Case ".dll", ".dl_", ".ocx"
                MyFil.Icon = bmpLib
            Case Else
                MyFil.Icon = bmpUnk
        End Select
    End Sub

    ''' <summary>
    ''' Stacks rows top to bottom from ListRect.Top in key order, each RowSize high, and leaves
    ''' LastRect on the final row for the scroll limits.
    ''' </summary>
    Private Sub SetPosList()
        Dim posy As Integer = ListRect.Top
        Select Case TypeList
            Case "Files"
                For Each MyFil As MyFile In ListRows.Values
                    MyFil.Rect = New Rectangle(0, posy, RowSize.Width, RowSize.Height)
                    LastRect = MyFil.Rect
                    posy = LastRect.Bottom
                Next
            Case "Contacts"
                For Each MyCon As MyContact In ListRows.Values
                    MyCon.Rect = New Rectangle(0, posy, RowSize.Width, RowSize.Height)
                    LastRect = MyCon.Rect
                    posy = LastRect.Bottom
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Runs on a background thread; any exception ends the whole loop quietly and leaves the
    ''' remaining rows with their placeholder icons.
    ''' </summary>
    Private Sub LoadIcon()

        Try
            For Each MyFil As MyFile In ListRows.Values
                ' Stops as soon as Position is moved away from (0,0).
                If m_Position.X <> 0 Or m_Position.Y <> 0 Then Exit Sub
                Select Case MyFil.Ext
                    Case ".exe", ".lnk", ".bmp", ".jpg", ".png", ".gif", ".tga", ".tif", ".tiff", ".jpeg", ".2bp"
                        ' Only executables, shortcuts and images get an icon made from the file
                        ' itself, sized RowSize.Height square; the current placeholder is passed
                        ' along as well.
                        MyFil.Icon = Utility.FileToBMP(MyFil.FullPath, True, RowSize.Height, RowSize.Height, MyFil.Icon, False)
                End Select
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Called repeatedly by the host: first applies fling momentum while no finger is down, then
    ''' moves PosYList at most AnimationsSpeed toward DestYList.
    ''' </summary>
    Public Sub Tick()

        If MouseIni.IsEmpty Then
            'Rollback
            If MouseMovedPosY <> 0 Then
                ' Momentum falls by a tenth of itself per tick: 57 becomes 52, then 47, and so on
                ' until it is below 10, when the tenth rounds down to 0 and momentum stops.
                Dim Range As Integer = Math.Abs(CLng(MouseMovedPosY)) \ 10
                If Range = 0 Then
                    MouseMovedPosY = 0
                ElseIf MouseMovedPosY > 0 Then
                    If MouseMovedPosY - Range < 0 Then
                        MouseMovedPosY = 0
                    Else
                        MouseMovedPosY -= Range
                    End If
                ElseIf MouseMovedPosY + Range > 0 Then
                    MouseMovedPosY = 0
                Else
                    MouseMovedPosY += Range
                End If
                ' Each tick's remaining momentum is added to the destination, so a fling keeps
                ' moving the list while it slows down.
                DestYList += MouseMovedPosY
            End If
        End If

        If PosYList <> DestYList Then
            ' Lower limit: with ListRect 40..440 and LastRect.Bottom 840 the minimum is -360,
            ' which shifts rows by -400 and puts the last row's bottom on 440; hitting either
            ' limit also cancels momentum.
            If DestYList < ListRect.Top + ListRect.Bottom - LastRect.Bottom Then
                DestYList = ListRect.Top + ListRect.Bottom - LastRect.Bottom
                MouseMovedPosY = 0
            ElseIf DestYList > ListRect.Top Then
                DestYList = ListRect.Top
                MouseMovedPosY = 0
            End If
            ' Within one step of the target the offset snaps to it; otherwise it moves a fixed
            ' AnimationsSpeed per tick.
            If Math.Abs(Math.Abs(PosYList) - Math.Abs(DestYList)) < Config.AnimationsSpeed Then
                PosYList = DestYList
            ElseIf PosYList > DestYList Then
                PosYList -= Config.AnimationsSpeed
            Else
                PosYList += Config.AnimationsSpeed
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both samples start at the touch point, so a release without movement measures a last step of
    ''' 0 and counts as a tap.
    ''' </summary>
    Public Sub MouseDown(ByVal MousePos As Point)

        MouseIni = MousePos
        MousePrec = MousePos

    End Sub

    ''' <summary>
    ''' Drags move the list directly; MouseIni advances to each sample so every call applies only
    ''' the movement since the previous one.
    ''' </summary>
    Public Sub MouseMove(ByVal MousePos As Point)

        ' Ignores drags when the offset is already outside the list's extent, or when every row
        ' fits on screen.
        If PosYList > ListRect.Bottom Or PosYList < 0 - LastRect.Bottom Then Exit Sub
        If ListRows.Count <= NumRowsScreen Then Exit Sub

        Dim MoveY = MousePos.Y - MouseIni.Y

        ' Movements under 10/DimScale pixels are jitter: no scroll happens, and the gesture still
        ' counts as a tap.
        If Math.Abs(MoveY) < 10 / Config.DimScale Then
            MouseMoved = False
            MouseMovedPosY = 0
            Exit Sub
        End If

        ' DestYList follows PosYList so Tick does not pull the list back while the finger is down.
        PosYList += MoveY
        DestYList = PosYList
        MousePrec = MouseIni
        MouseIni = MousePos
        MouseMoved = True

    End Sub

    ''' <summary>
    ''' Decides between a tap and a fling from the last drag step, then clears the drag state so
    ''' Tick starts applying momentum.
    ''' </summary>
    Public Sub MouseUp(ByVal MousePos As Point)

        ' Taps and flings are handled only while Position sits at (0,0).
        If m_Position.X <> 0 Or m_Position.Y <> 0 Then Exit Sub

        ' A last step under 10/DimScale pixels means the finger had stopped, so the release ends
        ' any fling.
        If Math.Abs(MousePrec.Y - MouseIni.Y) < 10 / Config.DimScale Then
            MouseMovedPosY = 0
            ' Tap targets are tried in order: tabs, the path strip, then list rows.
            If Not MouseMoved Then
                If FilesActive AndAlso rectFiles.Contains(MousePos) Then
                    If TypeList <> "Files" Then
                        CreateList("Files", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If
                ElseIf ContactsActive AndAlso rectContacts.Contains(MousePos) Then
                    If TypeList <> "Contacts" Then
                        CreateList("Contacts", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If
                ElseIf MultipleSelection And AddedRows.Count > 0 AndAlso rectAdded.Contains(MousePos) Then
                    If TypeList <> "Added" Then
                        CreateList("Added", "")
                        PosYList = ListRect.Top
                        DestYList = ListRect.Top
                    End If
                ElseIf TypeList = "Files" AndAlso PathFilesRect.Contains(MousePos) Then
                    ' Tapping the path strip goes up one level; if GetParentDir fails, the current
                    ' path is reloaded.
                    Dim ParentDir As String = PathFiles
                    On Error Resume Next
                    ParentDir = Utility.GetParentDir(PathFiles)
                    On Error GoTo 0
                    CreateList(TypeList, ParentDir)
                    PosYList = ListRect.Top
                    DestYList = ListRect.Top
                ElseIf ListRect.Contains(MousePos) Then
                    Select Case TypeList
                        Case "Files"
                            Dim RectFil As Rectangle
                            For Each ItemMyFile As MyFile In ListRows.Values
                                RectFil = ItemMyFile.Rect
                                RectFil.Offset(0, PosYList - ListRect.Top)
                                If RectFil.Contains(MousePos) Then
                                    ' Types 0 and 1 are navigation and directory rows that open a
                                    ' folder; type 2 is a file that toggles in AddedRows.
                                    Select Case ItemMyFile.Type
                                        Case 0, 1
                                            CreateList(TypeList, ItemMyFile.FullPath)
                                            PosYList = ListRect.Top
                                            DestYList = ListRect.Top
                                        Case 2
                                            If Not AddedRows.Contains("File: " & ItemMyFile.FullPath) Then
                                                ' Single-selection mode replaces the previous pick
                                                ' instead of adding to it.
                                                If MultipleSelection = False Then AddedRows.Clear()
                                                AddedRows.Add("File: " & ItemMyFile.FullPath)
                                            Else
                                                AddedRows.Remove("File: " & ItemMyFile.FullPath)
                                            End If
                                    End Select
                                    Exit For
                                End If
                            Next
                        Case "Contacts"
                            Dim RectCon As Rectangle
                            For Each ItemMyCon As MyContact In ListRows.Values
                                RectCon = ItemMyCon.Rect
                                RectCon.Offset(0, PosYList - ListRect.Top)
                                If RectCon.Contains(MousePos) Then
                                    If Not AddedRows.Contains("Contact: " & ItemMyCon.Name & "|" & ItemMyCon.Number) Then
                                        If MultipleSelection = False Then AddedRows.Clear()
                                        AddedRows.Add("Contact: " & ItemMyCon.Name & "|" & ItemMyCon.Number)
                                    Else
                                        AddedRows.Remove("Contact: " & ItemMyCon.Name & "|" & ItemMyCon.Number)
                                    End If
                                    Exit For
                                End If
                            Next
                        Case "Added"
                            Dim RectFil As Rectangle
                            For i As Integer = 0 To ListRows.Count - 1
                                RectFil = CType(ListRows.Values(i), Rectangle)
                                RectFil.Offset(0, PosYList - ListRect.Top)
                                If RectFil.Contains(MousePos) Then
                                    ' Everything after the first hyphen, trimmed, is the original
                                    ' AddedRows entry: "001 - File: \a.txt" removes "File:
                                    ' \a.txt".
                                    Dim TitleRow As String = ListRows.Keys(i)
                                    Dim IndHyp As Integer = TitleRow.IndexOf("-")
                                    If IndHyp >= 0 Then
                                        IndHyp += 1
                                        AddedRows.Remove(TitleRow.Substring(IndHyp, TitleRow.Length - IndHyp).Trim)
                                    End If
                                    ' Removing the last pick clears TypeList, so the rebuilt list
                                    ' is empty and no tab is shown as active.
                                    If AddedRows.Count = 0 Then TypeList = ""
                                    CreateList(TypeList, "")
                                    PosYList = ListRect.Top
                                    DestYList = ListRect.Top
                                    Exit For
                                End If
                            Next
                    End Select
                End If
            End If
        Else
            ' Fling speed is the last step; if it goes the same way as leftover momentum the two
            ' add up, so repeated flicks speed the list up.
            Dim MoveY As Integer = MousePos.Y - MousePrec.Y
            If MouseMovedPosY > 0 And MoveY > 0 Or MouseMovedPosY < 0 And MoveY < 0 Then
                MouseMovedPosY += MoveY
            Else
                MouseMovedPosY = MoveY
            End If
        End If

        ' Point.Empty here is what Tick checks before applying momentum.
        MousePrec = Nothing
        MouseIni = Nothing
        MouseMoved = False

    End Sub

End Class
