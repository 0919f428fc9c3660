''' <summary>
''' The picker that the Icons menu's Add opens, and the icons it adds.
''' </summary>
Public Class AddTests
    Inherits TestApp

    ''' <summary>
    ''' Icons page, Menu, Add: the picker slides in. Its tabs are at y 60 (Files x 60, Contacts
    ''' x 180, Sel. x 420) and row i of its list is centred at y 110 + 60 * i.
    ''' </summary>
    Private Sub OpenPicker()
        Tap(120, 620) : Ticks(15)
        Tap(360, 620) : Tap(360, 225) : Ticks(15)
        Assert.Equal(Point.Empty, Window.AddList.Position.Location)
    End Sub

    <Fact>
    Public Sub PicksInFilesAndContactsFillTheSelectionAndSelRemovesThem()
        IO.File.WriteAllText(IO.Path.Combine(Dir, "a.sh"), "")
        IO.File.WriteAllText(IO.Path.Combine(Dir, "contacts.txt"), "Rossi Mario;333111;;;;;;;" & vbLf)
        Environment.SetEnvironmentVariable("PHONE_CONTACTS", IO.Path.Combine(Dir, "contacts.txt"))
        jalveTo.Config.OutSess = Nothing
        OpenPicker()
        ' Rows: the root, the parent folder, then the files.
        Window.AddList.CreateList("Files", Dir)
        Tap(240, 230)
        Tap(180, 60) : Tap(240, 110)
        Assert.Equal(New String() {"File: " & IO.Path.Combine(Dir, "a.sh").Replace("/", "\"), "Contact: Rossi Mario|333111"}, Window.AddList.AddedRows.ToArray)

        Tap(420, 60) : Tap(240, 110)
        Assert.Equal(New String() {"Contact: Rossi Mario|333111"}, Window.AddList.AddedRows.ToArray)
    End Sub

    <Fact>
    Public Sub AFolderTwoLevelsBelowTheRootListsItsParentAsUp()
        OpenPicker()
        ' From the root the picker opens at, the folders are opened as a tap on their row does.
        For Each Folder As String In New String() {IO.Path.GetFileName(IO.Path.GetDirectoryName(Dir)), IO.Path.GetFileName(Dir)}
            Dim Rows As SortedList(Of String, Object) = Field(Window.AddList, "ListRows")
            Window.AddList.CreateList("Files", Rows.Values.First(Function(r) r.Type = 1 AndAlso r.Name = Folder).FullPath)
        Next
        Dim Up As Object = CType(Field(Window.AddList, "ListRows"), SortedList(Of String, Object)).Values.FirstOrDefault(Function(r) r.Name = "..")
        Assert.NotNull(Up)
        Assert.Equal(IO.Path.GetDirectoryName(Dir).Replace("/", "\"), Up.FullPath)
    End Sub

    <Fact>
    Public Sub AddMakesOneIconForEachPickAndSavesThem()
        OpenPicker()
        Window.AddList.AddedRows.AddRange({"File: /tmp/programmi/prog.sh", "Contact: Rossi Mario|333111"})
        Tap(360, 620) : Ticks(15)
        Dim Icons As List(Of drateTix2Library.MyIcon) = New drateTix2Library.Settings(IO.Path.Combine(AppDir, "Settings.xml")).Icons
        Assert.Equal(2, Icons.Count)
        Assert.Equal({"prog", "/tmp/programmi/prog.sh", "Normal"}, {Icons(0).Name, Icons(0).Link, Icons(0).Type})
        Assert.Equal({"Rossi Mario", "call:333111", "Normal"}, {Icons(1).Name, Icons(1).Link, Icons(1).Type})
        Assert.False(Window.IconsPage.AddActive)
        Assert.Equal(Point.Empty, Window.IconsPage.Position.Location)
    End Sub

    <Fact>
    Public Sub CancelAddsNothing()
        OpenPicker()
        Window.AddList.AddedRows.Add("File: /tmp/programmi/prog.sh")
        Tap(120, 620) : Ticks(15)
        Assert.Empty(jalveTo.Config.SettingsOps.Icons)
        Assert.Empty(New drateTix2Library.Settings(IO.Path.Combine(AppDir, "Settings.xml")).Icons)
        Assert.Null(Window.AddList)
        Assert.Equal(Point.Empty, Window.IconsPage.Position.Location)
    End Sub
End Class
