''' <summary>
''' drateTix2Library on a temp copy of the shipped Settings.xml.
''' </summary>
Public Class LibraryTests
    Implements IDisposable
    ''' <summary>
    ''' GetTempFileName creates an empty file, and the constructor overwrites it, so every test
    ''' (xUnit builds a new instance for each) starts from its own copy of the shipped settings.
    ''' </summary>
    Private ReadOnly m_Path As String = IO.Path.GetTempFileName()

    Public Sub New()
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml"), m_Path, True)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(m_Path)
    End Sub

    Private Function Order(ByVal s As drateTix2Library.Settings) As String
        ' Names are joined with no separator, so single-letter names give strings such as "ABCD".
        Order = ""
        For Each i As drateTix2Library.MyIcon In s.Icons : Order &= i.Name : Next
    End Function
    ''' <summary>
    ''' The four icons are added only in memory; nothing here saves them.
    ''' </summary>
    Private Function Abcd() As drateTix2Library.Settings
        Abcd = New drateTix2Library.Settings(m_Path)
        For Each n As String In {"A", "B", "C", "D"}
            Abcd.Icons.Add(New drateTix2Library.MyIcon With {.Name = n})
        Next
    End Function

    <Fact>
    Public Sub SaveThenLoadGivesSameSettingsAndIcons()
        Dim s As New drateTix2Library.Settings(m_Path)
        s.SetSetting("FontName", "Arial")
        s.SetSetting("Nuovo", "1")
        ' The colour is compared through ToArgb, because a Color is compared by value and the test
        ' only needs its ARGB number to survive.
        s.Icons.Add(New drateTix2Library.MyIcon With {.Name = "N", .Type = "Phone", .Image = "i.png", .Link = "\p.exe", .LinkArgs = "-x", .OpenAnimation = True, .OpenAnimationColor = Color.FromArgb(-65536)})
        ' An icon with nothing set must come back as empty strings, False and colour 0.
        s.Icons.Add(New drateTix2Library.MyIcon)
        s.Save()
        Dim r As New drateTix2Library.Settings(m_Path)
        ' Setting names must come back in the same order, not just as the same set.
        Assert.Equal(s.Names, r.Names)
        For Each n As String In s.Names : Assert.Equal(s.GetSetting(n), r.GetSetting(n)) : Next
        Assert.Equal("Arial", r.GetSetting("FontName"))
        Assert.Equal("1", r.GetSetting("Nuovo"))
        Assert.Equal(2, r.Icons.Count)
        With r.Icons(0)
            Assert.Equal("N|Phone|i.png|\p.exe|-x|True|-65536", String.Join("|", .Name, .Type, .Image, .Link, .LinkArgs, .OpenAnimation, .OpenAnimationColor.ToArgb))
        End With
        With r.Icons(1)
            Assert.Equal("|||||False|0", String.Join("|", .Name, .Type, .Image, .Link, .LinkArgs, .OpenAnimation, .OpenAnimationColor.ToArgb))
        End With
    End Sub

    <Fact>
    Public Sub GetSettingGivesStoredTextOrEmpty()
        Dim s As New drateTix2Library.Settings(m_Path)
        Assert.Equal("Tahoma", s.GetSetting("FontName"))
        ' An unknown name gives an empty string and not an error.
        Assert.Equal("", s.GetSetting("NonEsiste"))
    End Sub

    <Fact>
    Public Sub MoveIconInsertsBeforeTargetBothWays()
        Dim s As drateTix2Library.Settings = Abcd()
        ' The first argument is the index to insert before and the second is the icon to move: A
        ' (index 0) goes before D (index 3), which gives B C A D.
        s.MoveIcon(3, 0)
        Assert.Equal("BCAD", Order(s))
        s = Abcd()
        ' D (index 3) goes before B (index 1), which gives A D B C.
        s.MoveIcon(1, 3)
        Assert.Equal("ADBC", Order(s))
    End Sub

    <Fact>
    Public Sub RemoveIconDropsOnlyThatIcon()
        Dim s As drateTix2Library.Settings = Abcd()
        s.RemoveIcon(1)
        Assert.Equal("ACD", Order(s))
    End Sub

    <Fact>
    Public Sub ConfiguratorOkSavesGridValues()
        Dim s As New drateTix2Library.Settings(m_Path)
        Using f As New drateTix2Library.Configurator
            f.SettingsOps = s
            f.Show()
            ' Row 0 of the grid is FontName, as the later assertion shows; OK writes the grid to
            ' the file.
            f.dgvSettings.Rows(0).Cells(1).Value = "Verdana"
            f.mnuOk.PerformClick()
        End Using
        Dim r As New drateTix2Library.Settings(m_Path)
        Assert.Equal("Verdana", r.GetSetting("FontName"))
        ' Rows that were not edited keep the values they loaded with.
        Assert.Equal("64", r.GetSetting("IconWidth"))
        Assert.Equal("", r.GetSetting("HomeBtn1Link"))
        Assert.Equal(s.Names, r.Names)
    End Sub

    <Fact>
    Public Sub ConfiguratorCancelChangesNothing()
        Dim s As New drateTix2Library.Settings(m_Path)
        ' Taking the file bytes first lets the test prove that Cancel leaves the file
        ' byte-for-byte identical.
        Dim before As Byte() = IO.File.ReadAllBytes(m_Path)
        Using f As New drateTix2Library.Configurator
            f.SettingsOps = s
            f.Show()
            f.dgvSettings.Rows(0).Cells(1).Value = "Verdana"
            f.mnuCancel.PerformClick()
        End Using
        ' The Settings object in memory is also left unchanged.
        Assert.Equal("Tahoma", s.GetSetting("FontName"))
        Assert.Equal(before, IO.File.ReadAllBytes(m_Path))
    End Sub
End Class
