''' <summary>
''' The main window: soft keys, page switch, the open animation and Exit.
''' </summary>
Public Class WindowTests
    Inherits TestApp

    <Fact>
    Public Sub LeftKeySwitchesPagesAndEndsModes()
        ' The left soft key at (120, 620) with 15 ticks moves Icons to the origin and pushes Home
        ' off to x -480; the key caption then reads Home.
        Tap(120, 620) : Ticks(15)
        Assert.Equal(Point.Empty, Window.IconsPage.Position.Location)
        Assert.Equal(-480, Window.HomePage.Position.X)
        Assert.Equal("Home", jalveTo.Config.MenuTxt1)

        ' The caption is refreshed on a tick, so one tick is needed before it shows Done.
        Window.IconsPage.MoveActive = True : Ticks(1)
        Assert.Equal("Done", jalveTo.Config.MenuTxt1)
        ' While a mode is active, the left key ends the mode and keeps the Icons page in place.
        Tap(120, 620) : Ticks(15)
        Assert.False(Window.IconsPage.MoveActive)
        Assert.Equal(Point.Empty, Window.IconsPage.Position.Location)

        Tap(120, 620) : Ticks(15)
        Assert.Equal(Point.Empty, Window.HomePage.Position.Location)
        Assert.Equal("Icons", jalveTo.Config.MenuTxt1)
    End Sub

    <Fact>
    Public Sub RightKeyOpensAndClosesTheMenu()
        Tap(120, 620) : Ticks(15)
        ' The right soft key at (360, 620) toggles the menu open and shut, along with its pressed
        ' flag.
        Tap(360, 620)
        Assert.True(Window.IconsPage.ShowMenu)
        Assert.True(jalveTo.Config.MenuPushed2)
        Tap(360, 620)
        Assert.False(Window.IconsPage.ShowMenu)
        Assert.False(jalveTo.Config.MenuPushed2)
    End Sub

    <Fact>
    Public Sub OpenAnimationEndsByStartingItsLink()
        jalveTo.Config.Link = Script("anim")
        jalveTo.Config.LinkArgs = "go"
        jalveTo.Config.OpenAnimColor = New SolidBrush(Color.Red)
        jalveTo.Config.OpenAnim = True
        ' After 4 ticks the animation is still running and the link has not started; after 10 in
        ' all it has ended and run the script with its arguments.
        Ticks(4)
        Assert.True(jalveTo.Config.OpenAnim)
        Assert.False(IO.File.Exists(Mark))
        Ticks(6)
        Assert.False(jalveTo.Config.OpenAnim)
        Assert.Equal(jalveTo.Config.Link & " go", MarkText())
    End Sub

    <Fact>
    Public Sub ExitFromTheMenuClosesTheWindow()
        Dim f As jalveTo.drateTix = Window
        ' The first tap opens the menu and the second hits its Exit item at y 575, which disposes
        ' the window.
        Tap(360, 620) : Tap(360, 575)
        Assert.True(f.IsDisposed)
    End Sub
End Class
