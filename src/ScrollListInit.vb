''' <summary> ScrollList Class: setup
''' </summary>
''' <remarks>Sizes are laid out for a 480-pixel-wide screen and divided by Config.DimScale.</remarks>
Partial Public Class ScrollList

    ''' <summary>
    ''' Sets the layout and loads the images; the caller sets the colours, the title and the
    ''' options, then CreateList. From the top: the title bar, the four tabs, the list and the path
    ''' line just above the soft-key bar. The list starts one screen to the right; the form slides
    ''' it in.
    ''' </summary>
    Public Sub New(ByVal Screen As Rectangle)
        Dim D As Single = Config.DimScale
        m_Position = New Rectangle(Screen.Width, 0, Screen.Width, Screen.Height)
        m_DestPosition = m_Position
        m_AddedRows = New List(Of String)
        ListRows = New SortedList(Of String, Object)
        m_ScrollListBmp = New Bitmap(Screen.Width, Screen.Height)

        RowSize = New Size(Screen.Width, CInt(60 / D))
        IconSize = New Size(CInt(40 / D), CInt(40 / D))
        FntRow = New Font(Config.FontName, 10, FontStyle.Regular)
        FntRowBold = New Font(Config.FontName, 10, FontStyle.Bold)

        'Schede sotto la barra del titolo, alta 40
        Dim TabSize As New Size(Screen.Width \ 4, CInt(40 / D))
        rectFiles = New Rectangle(New Point(0, TabSize.Height), TabSize)
        rectContacts = New Rectangle(New Point(TabSize.Width, TabSize.Height), TabSize)
        rectOthers = New Rectangle(New Point(TabSize.Width * 2, TabSize.Height), TabSize)
        rectAdded = New Rectangle(New Point(TabSize.Width * 3, TabSize.Height), TabSize)

        PathFilesRect = New Rectangle(CInt(10 / D), Config.MenuRect1.Top - CInt(30 / D), Screen.Width - CInt(20 / D), CInt(30 / D))
        ListRect = New Rectangle(0, rectFiles.Bottom, Screen.Width, PathFilesRect.Top - rectFiles.Bottom)
        NumRowsScreen = ListRect.Height \ RowSize.Height
        PosYList = ListRect.Top
        DestYList = ListRect.Top

        btnCancel = LoadGfx("ListCancel.png", IconSize)
        bmpUp = LoadGfx("ListUp.png", IconSize)
        bmpDir = LoadGfx("ListDir.png", IconSize)
        bmpUnk = LoadGfx("ListUnk.png", IconSize)
        bmpExe = LoadGfx("ListExe.png", IconSize)
        bmpHtm = LoadGfx("ListHtm.png", IconSize)
        bmpImm = LoadGfx("ListImm.png", IconSize)
        bmpLib = LoadGfx("ListLib.png", IconSize)
        bmpMov = LoadGfx("ListMov.png", IconSize)
        bmpSnd = LoadGfx("ListSnd.png", IconSize)
        bmpTxt = LoadGfx("ListTxt.png", IconSize)
        bmpZip = LoadGfx("ListZip.png", IconSize)
        TopBar = LoadGfx("ListTab.png", TabSize)
        TopBarPushed = LoadGfx("ListTabPushed.png", TabSize)
    End Sub

    Private Function LoadGfx(ByVal FileName As String, ByVal Dimens As Size) As Bitmap
        Return Utility.FileToBMP(IO.Path.Combine(Config.DirGfx, FileName), True, Dimens.Width, Dimens.Height, Nothing)
    End Function

End Class
