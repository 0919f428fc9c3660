''' <summary>
''' Shows a full-screen about page that fades in over a screenshot of the screen and fades back out
''' before closing. Load captures the screen into BackBmp and starts a 40 ms timer. Each tick moves
''' FadeIn down or FadeOut up by 20 and invalidates. OnPaint builds the page in the gOff buffer,
''' then lays the screenshot over it using the active counter as its alpha. Clicks act only while
''' both counters are zero. The close hotspot sets FadeOut to 1, and once FadeOut passes 255 the
''' tick closes the form and frees the bitmaps and timer.
''' </summary>
Public Class About
    Private gOff As Bitmap
    Private AboutBmp As Bitmap
    Private BackBmp As Bitmap
    Private WithEvents tmr As Timer

    Private FadeIn As Integer
    Private FadeOut As Integer

    Dim Wdt As Integer
    Dim Hgt As Integer

    ''' <summary>
    ''' Hotspots are given in 480-wide design units divided by Config.DimScale. They are tested
    ''' against Control.MousePosition, which is in screen coordinates, so they line up with the form
    ''' only when it sits at the screen origin.
    ''' </summary>
    Private Sub About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If FadeIn = 0 And FadeOut = 0 Then
            Dim BtnDonate As Rectangle = New Rectangle(New Point(0, CInt(400.0F / Config.DimScale)), New Size(CInt(480.0F / Config.DimScale), CInt(240.0F / Config.DimScale)))
            Dim BtnSiteWeb As Rectangle = New Rectangle(New Point(0, CInt(230.0F / Config.DimScale)), New Size(CInt(480.0F / Config.DimScale), CInt(100.0F / Config.DimScale)))
            Dim BtnExit As Rectangle = New Rectangle(New Point(CInt(400.0F / Config.DimScale), 0), New Size(CInt(80.0F / Config.DimScale), CInt(80.0F / Config.DimScale)))

            If BtnDonate.Contains(Control.MousePosition) Then Utility.Donate()
            If BtnSiteWeb.Contains(Control.MousePosition) Then System.Diagnostics.Process.Start("http://www.launcher-vendor.example", "")
            If BtnExit.Contains(Control.MousePosition) Then FadeOut = 1
        End If
    End Sub

    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Using g As Graphics = Me.CreateGraphics
            BackBmp = CType((Utility.GetScreenshot(g, Screen.PrimaryScreen.Bounds)).Clone, Bitmap)
        End Using
        AboutBmp = CType((My.Resources.AboutBmp).Clone, Bitmap)

        FadeIn = 255 : FadeOut = 0

        tmr = New Timer
        tmr.Interval = 40
        tmr.Enabled = True

        Wdt = Screen.PrimaryScreen.Bounds.Width
        Hgt = Screen.PrimaryScreen.Bounds.Height

        gOff = New Bitmap(Wdt, Hgt)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The whole frame is composed in gOff and copied to the screen in a single DrawImage call.
        Using g As Graphics = Graphics.FromImage(gOff)
            Dim rect As Rectangle
            rect = New Rectangle(0, 0, Wdt, Hgt)
            g.DrawImage(AboutBmp, rect, New Rectangle(0, 0, AboutBmp.Width, AboutBmp.Height), GraphicsUnit.Pixel)

            Dim FntHomeVers As Font = New Font(Config.FontName, 12, FontStyle.Bold)
            Dim Size As Size = g.MeasureString("Version " & Config.VersionProgram, FntHomeVers).ToSize
            ' The X value centres the text as (Wdt - width) / 2; for example, a 480-wide screen
            ' and 200-wide text start at 140.
            Utility.WriteShadowText(g, "Version " & Config.VersionProgram, FntHomeVers, Config.brsWhite, Config.brsGray, ((Wdt - Size.Width) / 2), CInt(340.0F / Config.DimScale), 0, CInt(4.0F / Config.DimScale))
            FntHomeVers.Dispose()

            If FadeOut > 0 Then
                Utility.DrawAlpha(g, BackBmp, FadeOut, 0, 0)
            ElseIf FadeIn > 0 Then
                Utility.DrawAlpha(g, BackBmp, FadeIn, 0, 0)
            End If
        End Using
        e.Graphics.DrawImage(gOff, 0, 0)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Non faccio nulla, per evitare il tremolio
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr.Tick
        ' Fade-out runs 1, 21, …, 241, 261. The tick after the value passes 255 closes the form,
        ' so the closing fade lasts about 14 ticks of 40 ms.
        If FadeOut > 0 Then
            If FadeOut >= 255 Then
                Me.Close()
                Utility.DestroyBmp(BackBmp)
                Utility.DestroyBmp(AboutBmp)
                Utility.DestroyBmp(gOff)
                tmr.Dispose() : tmr = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
                Exit Sub
            Else
                FadeOut += 20
            End If
        ElseIf FadeIn < 0 Then
            FadeIn = 0
        ElseIf FadeIn > 0 Then
            FadeIn -= 20
        End If

        Me.Invalidate()
    End Sub
End Class
