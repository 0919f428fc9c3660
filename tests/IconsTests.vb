''' <summary>
''' The Icons page: pages, launching, and the Edit, Move and Delete modes.
''' </summary>
Public Class IconsTests
    Inherits TestApp

    ''' <summary>
    ''' Count icons named Icona1, Icona2... on the Icons page, slid in by the left soft key. With
    ''' 64-pixel icons and names 20 fit a page, 5 a row: the first row's centres are at y 100 and
    ''' x 72, 156, 240...
    ''' </summary>
    Private Function ShowIcons(ByVal Count As Integer, Optional ByVal Link As String = "") As List(Of drateTix2Library.MyIcon)
        For i As Integer = 1 To Count
            jalveTo.Config.SettingsOps.Icons.Add(New drateTix2Library.MyIcon With {.Name = "Icona" & i, .Type = "Normal", .Link = Link})
        Next
        Window.IconsPage.InitializeIcons()
        ' The left soft key slides the Icons page in, and 15 timer ticks are enough for the slide
        ' to end, so the icon centres given in the summary are valid once this returns.
        Tap(120, 620) : Ticks(15)
        ' The caller gets the same list object that the settings hold, not a snapshot, so edits
        ' made later through the window show up in it.
        Return jalveTo.Config.SettingsOps.Icons
    End Function

    ''' <summary>
    ''' Reads back a new Settings built from the file on disk, so the result shows what was saved
    ''' rather than what is in memory.
    ''' </summary>
    Private Shared Function SavedNames() As String
        Dim Names As New List(Of String)
        For Each Icona As drateTix2Library.MyIcon In New drateTix2Library.Settings(IO.Path.Combine(AppDir, "Settings.xml")).Icons
            Names.Add(Icona.Name)
        Next
        ' Names come back comma-joined in stored order; with no icons the result is an empty
        ' string.
        Return String.Join(",", Names)
    End Function

    <Fact>
    Public Sub InitializeIconsSpreadsIconsOverPages()
        ' 45 icons at 20 per page give pages of 20, 20 and 5, which is 3 pages.
        Dim Icons As List(Of drateTix2Library.MyIcon) = ShowIcons(45)
        Assert.Equal(3, Window.IconsPage.NumPages)
        ' Icon 20 is the first icon of page 2, and positions are kept per page, so it shares the
        ' first icon's position.
        Assert.Equal(Icons(0).Position, Icons(20).Position)
        Assert.Equal(Icons(0).Position.Y, Icons(4).Position.Y)
        ' Icons 0 to 4 fill the first row, so icon 5 starts a lower row.
        Assert.True(Icons(5).Position.Y > Icons(0).Position.Y)
    End Sub

    <Fact>
    Public Sub DragPastAThirdOfTheWidthChangesPage()
        ShowIcons(25)
        ' 25 icons make 2 pages, numbered from 1; a 100-pixel drag to the left stays under the
        ' threshold, so page 1 remains active.
        Tap(400, 300, 300, 300) : Ticks(10)
        Assert.Equal(1, Window.IconsPage.PageActive)
        ' A 200-pixel drag to the left passes the threshold and moves to page 2; the same drag to
        ' the right then brings back page 1.
        Tap(400, 300, 200, 300) : Ticks(10)
        Assert.Equal(2, Window.IconsPage.PageActive)
        Tap(100, 300, 300, 300) : Ticks(10)
        Assert.Equal(1, Window.IconsPage.PageActive)
    End Sub

    <Fact>
    Public Sub TapStartsTheLinkAndCallLinksDialThroughThePhone()
        ' Both icons start with the script as their link, then the second is switched to a call
        ' link.
        Dim Icons As List(Of drateTix2Library.MyIcon) = ShowIcons(2, Script("icona"))
        Icons(1).Link = "call:0612345678"
        ' The first icon's centre; the script writes its own path with no arguments, so the mark
        ' text equals the link.
        Tap(72, 100)
        Assert.Equal(Icons(0).Link, MarkText())

        Dim Uscita As New IO.StringWriter
        Dim Standard As IO.TextWriter = Console.Out
        ' The dial report is written to standard output, so it is captured here; restoring the old
        ' writer afterwards keeps later output visible.
        Console.SetOut(Uscita)
        Tap(156, 100)
        Console.SetOut(Standard)
        Assert.Contains("Calling 0612345678", Uscita.ToString)
    End Sub

    <Fact>
    Public Sub MoveReordersTheIconsAndSavesThem()
        ShowIcons(4)
        Window.IconsPage.MoveActive = True
        ' Icona1 dropped on the third icon's centre (x 240) ends at index 2, after Icona3; the
        ' next drag takes Icona4 (x 324) onto the first centre and it becomes first.
        Tap(72, 100, 240, 100)
        Assert.Equal("Icona2,Icona3,Icona1,Icona4", SavedNames())
        Tap(324, 100, 72, 100)
        Assert.Equal("Icona4,Icona2,Icona3,Icona1", SavedNames())
    End Sub

    <Fact>
    Public Sub EditOkSavesTheIconAndCancelChangesNothing()
        Dim Icons As List(Of drateTix2Library.MyIcon) = ShowIcons(1)
        Window.IconsPage.EditActive = True
        ' The edit dialog is modal, so Tap blocks until it closes; the handler has to be armed
        ' first so its timer fills in and confirms the form during that wait.
        WhenShown("IconEdit", Sub(f As jalveTo.IconEdit)
                                  f.IconName.Text = "Nuovo"
                                  f.IconType.Text = "SMS"
                                  f.mnuOk.PerformClick()
                              End Sub)
        Tap(72, 100)
        ' The list is the live one, so the new name and type are visible here without reloading.
        Assert.Equal("Nuovo", Icons(0).Name)
        Assert.Equal("SMS", Icons(0).Type)
        Assert.Equal("Nuovo", SavedNames())

        ' Cancel must leave both the icon in memory and the saved file as they were after the
        ' first edit.
        WhenShown("IconEdit", Sub(f As jalveTo.IconEdit)
                                  f.IconName.Text = "Altro"
                                  f.mnuCancel.PerformClick()
                              End Sub)
        Tap(72, 100)
        Assert.Equal("Nuovo", Icons(0).Name)
        Assert.Equal("Nuovo", SavedNames())
    End Sub

    <Fact>
    Public Sub DeleteAfterYesRemovesTheIconAndSaves()
        ShowIcons(2)
        Window.IconsPage.DelActive = True
        ' The Yes button is found by its text with the accelerator ampersand removed.
        WhenShown("MessageBoxForm", Sub(f As Form)
                                        For Each c As Control In f.Controls
                                            If c.Text.Replace("&", "") = "Yes" Then CType(c, Button).PerformClick()
                                        Next
                                    End Sub)
        Tap(72, 100)
        Assert.Equal("Icona2", SavedNames())
        ' The icon is dropped from the in-memory list too, not only from the file.
        Assert.Equal(1, jalveTo.Config.SettingsOps.Icons.Count)
    End Sub
End Class
