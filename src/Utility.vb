' Collects the device and drawing helpers the rest of the program calls. It holds native wrappers
' that show or hide the taskbar, Start button and input panel, plus GDI blitting and alpha
' blending, icon extraction from executables and shortcuts, image scaling math, text effects,
' program and phone-call launching, notification badges and a registry store for settings. Image
' loading flows through FileToBMP: it takes an icon from ExtractIconFromExe or loads an image
' file, then centers it with ZoomImage in a fixed-size bitmap keyed on its top-left pixel. Several
' drawing routines share the program-wide ia ImageAttributes and DimScale values, so each sets its
' own color key right before drawing. Each GetHdc here is released before its Graphics is
' disposed.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports Microsoft.WindowsMobile.Status
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.WindowsMobile.Telephony

#End Region

Module Utility

    ''' <summary>
    ''' SHFullScreen state bits. Show and hide are separate flags for each element, and each call in
    ''' this module passes exactly one of them.
    ''' </summary>
    Private Const SHFS_SHOWSTARTICON As Int32 = 16
    Private Const SHFS_HIDESTARTICON As Int32 = 32

    Private Const SHFS_HIDESIPBUTTON As Int32 = 8
    Private Const SHFS_SHOWSIPBUTTON As Int32 = 4

    Private Const SHFS_SHOWTASKBAR As Int32 = 1
    Private Const SHFS_HIDETASKBAR As Int32 = 2

    ''' <summary>
    ''' Used by the Start button and input panel helpers, so they act on whichever window is in
    ''' front at call time.
    ''' </summary>
    Private Declare Function GetForegroundWindow Lib "coredll.dll" ( _
    ) As IntPtr
    Private Declare Function SHFullScreen Lib "aygshell.dll" ( _
    ByVal hwndRequester As IntPtr, _
    ByVal dwState As Int32 _
    ) As Boolean
    ''' <summary>
    ''' Per Win32, the Boolean result reports whether the window was disabled before the call, not
    ''' whether the call succeeded.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Private Function EnableWindow( _
    ByVal hwnd As System.IntPtr, _
    ByVal bEnable As Boolean _
    ) As Boolean
    End Function
    <DllImport("coredll.dll")> _
    Private Function FindWindow( _
    ByVal lpClassName As String, _
    ByVal lpWindowName As String _
    ) As IntPtr
    End Function

    ''' <summary>
    ''' Public so other code can blit directly. In this module it is used by GetScreenshot and
    ''' DrawBitmap, always with SRCCOPY.
    ''' </summary>
    Public Declare Function BitBlt Lib "coredll.dll" ( _
        ByVal hdc As System.IntPtr, _
        ByVal nXDest As System.Int32, _
        ByVal nYDest As System.Int32, _
        ByVal nWidth As System.Int32, _
        ByVal nHeight As System.Int32, _
        ByVal hdcSrc As System.IntPtr, _
        ByVal nXSrc As System.Int32, _
        ByVal nYSrc As System.Int32, _
        ByVal dwRop As System.Int32 _
    ) As System.Boolean
#Region ">Extract Icon From Exe"
    ''' <summary>
    ''' Fills the two arrays with native icon handles. Any non-zero handle it returns must be freed
    ''' with DestroyIcon, which ExtractIconFromExe does in its Finally block.
    ''' </summary>
    <DllImportAttribute("coredll.dll")> _
    Private Function ExtractIconEx(ByVal szFileName As String, nIconIndex As Integer, phiconLarge() As IntPtr, phiconSmall() As IntPtr, nIcons As UInteger) As Integer
    End Function

    Private Declare Function DestroyIcon Lib "coredll.dll" _
        (ByVal hIcon As System.IntPtr) As Integer

    ''' <summary>
    ''' Raster operation codes passed as BitBlt's dwRop. Of these, only SRCCOPY is used in this
    ''' module.
    ''' </summary>
    Public Enum TernaryRasterOperations As Integer
        SRCCOPY = 13369376 '0x00CC0020 /* dest = source       */
        SRCPAINT = 15597702 '0x00EE0086 /* dest = source OR dest  */
        SRCAND = 8913094 '0x008800C6 /* dest = source AND dest   */
        SRCINVERT = 6684742 '0x00660046 /* dest = source XOR dest  */
        SRCERASE = 4457256 '0x00440328 /* dest = source AND (NOT dest )   */
        NOTSRCCOPY = 3342344 '0x00330008 /* dest = (NOT source)    */
        NOTSRCERASE = 1114278 '0x001100A6 /* dest = (NOT src) AND (NOT dest) */
        MERGECOPY = 12583114 '0x00C000CA /* dest = (source AND pattern)   */
        MERGEPAINT = 12255782 '0x00BB0226 /* dest = (NOT source) OR dest    */
        PATCOPY = 15728673 '0x00F00021 /* dest = pattern        */
        PATPAINT = 16452105 '0x00FB0A09 /* dest = DPSnoo        */
        PATINVERT = 5898313 '0x005A0049 /* dest = pattern XOR dest  */
        DSTINVERT = 5570569 '0x00550009 /* dest = (NOT dest)     */
        BLACKNESS = 66 '0x00000042 /* dest = BLACK       */
        WHITENESS = 16711778 '0x00FF0062 /* dest = WHITE       */
    End Enum

#End Region
#Region ">Alpha Blend per Trasparenza"
    <DllImportAttribute("coredll.dll")> _
    Public Function AlphaBlend(hdcDest As IntPtr, xDest As Int32, yDest As Int32, cxDest As Int32, cyDest As Int32, hdcSrc As IntPtr, xSrc As Int32, ySrc As Int32, cxSrc As Int32, cySrc As Int32, blendFunction As BlendFunction) As Int32
    End Function

    ''' <summary>
    ''' Sequential layout keeps the four bytes in the native BLENDFUNCTION order, and the struct is
    ''' passed by value to AlphaBlend. Reordering or adding fields would garble the blend.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BlendFunction
        Public BlendOp As Byte
        Public BlendFlags As Byte
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    Public Enum SourceConstantAlpha As Byte
        Transparent = 0
        Opaque = 255
    End Enum
    Public Enum BlendOperation As Byte
        AC_SRC_OVER = 0
    End Enum

    Public Enum BlendFlags As Byte
        Zero = &H0
    End Enum

    Public Enum AlphaFormat As Byte
        AC_SRC_ALPHA = &H1
    End Enum
#End Region
#Region "Task Bar and SIP Roba"
    'Abilita/Disabilita
    Private Function SetTaskBarEnabled(bEnabled As Boolean) As Boolean
        ' Looks up the shell taskbar by its window class. If no such window exists, the function
        ' reports True as if the change had been made.
        Dim hWnd As IntPtr
        hWnd = FindWindow("HHTaskBar", Nothing)

        If Not (hWnd.Equals(IntPtr.Zero)) Then
            If bEnabled Then
                Return EnableWindow(hWnd, True)
            Else
                Return EnableWindow(hWnd, False)
            End If
        Else
            Return True
        End If
    End Function
    'Visibile
    Private Function SetTaskbarVisible(visible As Boolean) As Boolean
        ' If the taskbar window is not found, Return Nothing on a Boolean function yields False.
        Dim hWnd As IntPtr
        hWnd = FindWindow("HHTaskBar", Nothing)

        If Not (hWnd.Equals(IntPtr.Zero)) Then
            If visible Then
                Return SHFullScreen(hWnd, SHFS_SHOWTASKBAR)
            Else
                Return SHFullScreen(hWnd, SHFS_HIDETASKBAR)
            End If
        End If

        Return Nothing
    End Function
    'Start Button
    Private Function SetStartButtonVisible( _
    ByVal visible As Boolean _
    ) As Boolean

        ' Because the foreground window is used, the Start icon change applies to the form that is
        ' in front. It takes effect only when called while the program's own form is active.
        Dim hWnd As IntPtr
        hWnd = GetForegroundWindow()
        If Not (hWnd.Equals(IntPtr.Zero)) Then
            If visible Then
                Return SHFullScreen(hWnd, SHFS_SHOWSTARTICON)
            Else
                Return SHFullScreen(hWnd, SHFS_HIDESTARTICON)
            End If
        End If

        Return Nothing

    End Function
    'SIP
    Private Function SetSIPVisible(visible As Boolean) As Boolean
        'SHFS_SHOWSIPBUTTON e SHFS_HIDESIPBUTTON : buggano

        Dim hWnd As IntPtr
        ' Same foreground-window rule as the Start button helper. If no window is in front, the
        ' result is False.
        hWnd = GetForegroundWindow()

        If Not (hWnd.Equals(IntPtr.Zero)) Then

            If visible Then
                Return SHFullScreen(hWnd, SHFS_SHOWSIPBUTTON)
            Else
                Return SHFullScreen(hWnd, SHFS_HIDESIPBUTTON)
            End If
        End If

        Return Nothing
    End Function

#Region "Start Modifiche Task Bar"

    'Task Bar
    Public Sub ShowTaskBar()
        ' Enabling comes before showing, and HideTaskBar hides before disabling. Through these two
        ' subs the taskbar is never visible while disabled.
        SetTaskBarEnabled(True)
        SetTaskbarVisible(True)
    End Sub
    Public Sub HideTaskBar()
        SetTaskbarVisible(False)
        SetTaskBarEnabled(False)
    End Sub

    'SIP
    Public Sub ShowSIP()
        SetSIPVisible(True)
    End Sub
    Public Sub HideSIP()
        SetSIPVisible(False)
    End Sub

    'Start Button
    Public Sub HideStartButton()
        SetStartButtonVisible(False)
    End Sub
    Public Sub ShowStartButton()
        SetStartButtonVisible(True)
    End Sub
#End Region
#End Region
#Region "Conversione file/Bitmap"
    ''' <summary>
    ''' Copies the rect area of gx into a new bitmap of rect's size. The source offset is
    ''' rect.Left/rect.Top and the destination is 0,0. For example, rect (10,20,100,50) yields a
    ''' 100x50 bitmap of gx's pixels from (10,20) to (109,69). The caller owns the returned bitmap.
    ''' </summary>
    Public Function GetScreenshot(ByVal gx As Graphics, ByVal rect As Rectangle) As Bitmap
        Dim bm As New Bitmap(rect.Width, rect.Height)
        Using g As Graphics = Graphics.FromImage(bm)
            Dim hdc As IntPtr = g.GetHdc
            Dim srcHdc As IntPtr = gx.GetHdc
            BitBlt(hdc, 0, 0, rect.Width, rect.Height, _
                   srcHdc, rect.Left, rect.Top, _
                   TernaryRasterOperations.SRCCOPY)
            ' Both device contexts must be released before the Using block disposes g. Otherwise g
            ' and gx stay locked to GDI and later drawing calls on them fail.
            g.ReleaseHdc(hdc)
            gx.ReleaseHdc(srcHdc)
        End Using
        Return bm
    End Function

    ''' <summary>
    ''' Copies pixels from the bitmap's origin to rect on g without scaling. rect.Width and
    ''' rect.Height only limit how many pixels are copied. The Single coordinates are converted to
    ''' Int32 for BitBlt.
    ''' </summary>
    Public Sub DrawBitmap(ByVal g As Graphics, ByVal Bmp As Bitmap, rect As RectangleF)
        Using tempbmp As Graphics = Graphics.FromImage(Bmp)
            Dim hdc As IntPtr = g.GetHdc()
            Dim tempHdc As IntPtr = tempbmp.GetHdc()
            BitBlt(hdc, rect.X, rect.Y, rect.Width, rect.Height, tempHdc, _
                   0, 0, _
                   TernaryRasterOperations.SRCCOPY)
            g.ReleaseHdc(hdc)
            tempbmp.ReleaseHdc(tempHdc)
        End Using
    End Sub

#Region "Icon Converter"
    ''' <summary>
    ''' Returns the first icon of an executable as a managed Icon, or Nothing on failure. A .lnk
    ''' path is first resolved to the executable it points at.
    ''' </summary>
    Public Function ExtractIconFromExe(ByVal file As String, ByVal large As Boolean) As Icon
        'Legge l'icona da un file eseguibile
        Dim icn As Icon = Nothing
        Try
            Dim totalIcons As Int32 = 0
            Dim iconSmall(0) As IntPtr
            iconSmall(0) = IntPtr.Zero
            Dim iconLarge(0) As IntPtr
            iconLarge(0) = IntPtr.Zero

            ' Shortcut files are scanned line by line for a path. ":MS" is expanded, and a "#" on
            ' a line with no backslash is expanded, both to the \Windows\ folder. Parsing stops at
            ' the first line that contains a backslash.
            If file.EndsWith(".lnk") Then
                Dim iniRead As New System.IO.StreamReader(file)
                Dim line As String = iniRead.ReadLine

                Dim ind As Int32
                Dim sg As Int32
                Dim pt As Int32

                While line IsNot Nothing
                    If line.IndexOf(":MS") >= 0 Then
                        line = line.Replace(":MS", "\Windows\")
                    End If
                    If line.IndexOf("\") = -1 And line.IndexOf("#") >= 0 Then
                        line = line.Replace("#", "\Windows\")
                    End If

                    sg = line.IndexOf("\")
                    pt = line.IndexOf("?")
                    ind = line.IndexOf(".exe")

                    ' The path starts at the first backslash and ends before a later "?", else
                    ' after a later ".exe", else at end of line. For example, 12#"\Program
                    ' Files\App\app.exe" -x gives \Program Files\App\app.exe, because the quote
                    ' sits before the backslash.
                    If sg >= 0 Then
                        If pt > sg Then
                            file = line.Substring(sg, pt - sg)
                            Exit While
                        ElseIf ind > sg Then
                            file = line.Substring(sg, ind + 4 - sg)
                            Exit While
                        Else
                            file = line.Substring(sg)
                            Exit While
                        End If
                    End If

                    line = iniRead.ReadLine()
                End While
                ' Strips any remaining double quotes and whitespace. It appends .exe when the
                ' extracted path lacks it, so a line ending at "?" still names an executable.
                file = file.Replace(Chr(34), "")
                file = file.Trim
                If Not file.EndsWith(".exe") Then
                    file &= ".exe"
                End If

                iniRead.Close()
                iniRead = Nothing
            End If

            Try
                If large Then
                    ' With large False the two arrays swap places in the call, so the small icon
                    ' lands in iconLarge. Either way iconLarge(0) holds the requested size, and
                    ' that is the only slot read below.
                    totalIcons = ExtractIconEx(file, 0, iconLarge, iconSmall, 1)
                Else
                    totalIcons = ExtractIconEx(file, 0, iconSmall, iconLarge, 1)
                End If

                If totalIcons > 0 Then
                    If Not iconLarge(0).Equals(System.IntPtr.Zero) Then
                        ' The clone is what gets returned. The native handles in both arrays are
                        ' destroyed in Finally whether or not extraction succeeded.
                        Dim tmpIcon As Icon = Icon.FromHandle(iconLarge(0))
                        icn = CType(tmpIcon.Clone(), Icon)
                    End If
                End If
            Catch ex As Exception
                ' Shows the error, then rethrows it wrapped. The outer handler catches that too,
                ' so callers never see an exception and just get Nothing.
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                Throw New ApplicationException("Could not extract icon", ex)
            Finally
                ' Every non-zero handle is destroyed, including the unused other-size icon the
                ' call may have filled.
                For Each x As IntPtr In iconLarge
                    If Not x.Equals(System.IntPtr.Zero) Then : DestroyIcon(x) : End If
                Next
                For Each x As IntPtr In iconSmall
                    If Not x.Equals(System.IntPtr.Zero) Then : DestroyIcon(x) : End If
                Next
            End Try
        Catch ex As Exception
            ' Also catches shortcut-reading errors, such as a missing or unreadable .lnk file. In
            ' that case no icon extraction is attempted.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        End Try

        Return icn
    End Function

    ''' <summary>
    ''' Produces a Wdt x Hgt bitmap from an executable, shortcut or image file, or returns
    ''' IconDefault itself when nothing could be loaded. The caller owns a newly created result but
    ''' must not dispose IconDefault through it.
    ''' </summary>
    Public Function FileToBMP(ByVal FilePath As String, ByVal Large As Boolean, ByVal Wdt As Integer, ByVal Hgt As Integer, ByVal IconDefault As Bitmap, Optional ByVal Transparent As Boolean = True) As Bitmap
        'genera l'icona che non c'era
        Dim ico As Icon = Nothing
        Dim _Bmp As Bitmap = Nothing
        Dim NewBmp As Bitmap = Nothing

        ' Load failures are swallowed here, and an unknown extension simply leaves both ico and
        ' _Bmp empty. Either outcome falls through to returning IconDefault.
        Try
            If System.IO.File.Exists(FilePath) Then
                Select Case System.IO.Path.GetExtension(FilePath).ToLower
                    Case ".exe", ".lnk" '.ico >>> bmp
                        ico = ExtractIconFromExe(FilePath, Large)
                    Case ".bmp", ".jpg", ".png", ".gif", ".tga", ".tif", ".tiff", ".jpeg", ".2bp"
                        _Bmp = New Bitmap(FilePath)
                End Select
            End If
        Catch ex As Exception : End Try

        If Not ico Is Nothing Then
            ' The icon is rendered into a bitmap of its own size so one path below can scale both
            ' icons and image files.
            _Bmp = New Bitmap(ico.Width, ico.Height)
            Using g As Graphics = Graphics.FromImage(_Bmp)
                g.DrawIcon(ico, 0, 0)
            End Using
            ico.Dispose()
        End If

        If Not _Bmp Is Nothing Then
            NewBmp = New Bitmap(Wdt, Hgt)
            Using g As Graphics = Graphics.FromImage(NewBmp)
                If Transparent Then
                    ' With Transparent, the background is filled with the source's top-left pixel
                    ' color, the same color used as the key below. The caller can then treat that
                    ' color as transparent. Otherwise the background is Fuchsia.
                    g.Clear(_Bmp.GetPixel(0, 0))
                Else
                    g.Clear(Color.Fuchsia)
                End If
                Dim ia As New ImageAttributes
                ' Pixels matching the top-left color are skipped while drawing, so a uniform
                ' border color around the image drops out.
                ia.SetColorKey(_Bmp.GetPixel(0, 0), _Bmp.GetPixel(0, 0))

                ' ZoomImage gives an aspect-preserving rectangle centered in the target. A 64x32
                ' image into 48x48, for example, is drawn at (0,12) with size 48x24.
                g.DrawImage(_Bmp, ZoomImage(New Size(_Bmp.Width, _Bmp.Height), New Size(NewBmp.Width, NewBmp.Height)), _
                            0, 0, _Bmp.Width, _Bmp.Height, GraphicsUnit.Pixel, ia)
            End Using
            ' The intermediate bitmap is disposed here because only NewBmp leaves the function.
            DestroyBmp(_Bmp)

            Return NewBmp
        End If

        Return IconDefault

    End Function
#End Region

#Region "Bitmap Converter"
    ''' <summary>
    ''' Rescales bmp into a new Wdt x Hgt bitmap. It returns Nothing when bmp is Nothing and never
    ''' disposes the input.
    ''' </summary>
    Public Function BmpToIco(ByVal bmp As Bitmap, ByVal Wdt As Integer, ByVal Hgt As Integer, Optional ByVal Transparent As Boolean = True) As Bitmap
        'Ridimensiona l'icona per la misura corretta
        Dim NewBmp As Bitmap = Nothing
        If Not bmp Is Nothing Then
            NewBmp = New Bitmap(Wdt, Hgt)
            Using g As Graphics = Graphics.FromImage(NewBmp)
                If Transparent Then
                    g.Clear(bmp.GetPixel(0, 0))
                    Dim ia As New ImageAttributes
                    ia.SetColorKey(bmp.GetPixel(0, 0), bmp.GetPixel(0, 0))

                    g.DrawImage(bmp, ZoomImage(New Size(bmp.Width, bmp.Height), New Size(NewBmp.Width, NewBmp.Height)), _
                                0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, ia)
                Else
                    g.Clear(Color.Fuchsia)
                    ' The opaque path keeps a 1-pixel Fuchsia frame. It fits the image into the
                    ' size shrunk by 2, then draws it at (1,1) using only the fitted size, so the
                    ' image sits at the top-left inside the frame instead of centered.
                    Dim bmpRect As Rectangle = ZoomImage(New Size(bmp.Width, bmp.Height), New Size(NewBmp.Width - 2, NewBmp.Height - 2))
                    g.DrawImage(bmp, New Rectangle(1, 1, bmpRect.Width, bmpRect.Height), New Rectangle(0, 0, bmp.Width, bmp.Height), GraphicsUnit.Pixel)
                End If

            End Using
        End If
        Return NewBmp

    End Function
#End Region

#Region "Plane Graphic Utility"
    ''' <summary>
    ''' Blends the whole image onto gx at (x,y) with one constant opacity. transp is clamped to
    ''' 0..255, and 0 skips drawing entirely since the result would be invisible. For example, 128
    ''' mixes roughly half of each pixel over the destination.
    ''' </summary>
    Public Sub DrawAlpha(ByVal gx As Graphics, ByVal image As Bitmap, ByVal transp As Int32, ByVal x As Int32, ByVal y As Int32)
        If transp < 0 Then transp = 0 'illegal value!
        If transp > 255 Then transp = 255 'illegal value!
        If transp > 0 Then
            Using g As Graphics = Graphics.FromImage(image)
                Dim hdc As IntPtr = gx.GetHdc
                Dim tempHdc As IntPtr = g.GetHdc
                Dim alpha As BlendFunction = Nothing
                alpha.BlendOp = BlendOperation.AC_SRC_OVER
                alpha.BlendFlags = BlendFlags.Zero
                alpha.SourceConstantAlpha = CType(transp, Byte)
                ' AlphaFormat 0 makes AlphaBlend use only SourceConstantAlpha and ignore any
                ' per-pixel alpha in the bitmap.
                alpha.AlphaFormat = 0
                AlphaBlend(hdc, x, y, image.Width, _
                           image.Height, tempHdc, 0, 0, _
                           image.Width, image.Height, alpha)
                gx.ReleaseHdc(hdc)
                g.ReleaseHdc(tempHdc)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Draws TopBmp onto BackBmp at TopPos, keyed on TopBmp's top-left color, then alpha-blends
    ''' BackBmp onto g at 0,0. BackBmp is permanently modified, so callers needing a clean
    ''' background must pass a copy.
    ''' </summary>
    Public Sub DrawAlphaTransp(ByRef g As Graphics, ByVal BackBmp As Bitmap, ByVal TopBmp As Bitmap, ByVal TopPos As Rectangle, ByVal Transp As Byte)
        Using gBlend As Graphics = Graphics.FromImage(BackBmp)
            ' ia is the shared ImageAttributes also used by DrawNotify. Its color key is
            ' overwritten on each call, so it must be set immediately before each DrawImage.
            ia.SetColorKey(TopBmp.GetPixel(0, 0), TopBmp.GetPixel(0, 0))
            gBlend.DrawImage(TopBmp, TopPos, 0, 0, TopBmp.Width, TopBmp.Height, GraphicsUnit.Pixel, ia)
        End Using

        Utility.DrawAlpha(g, BackBmp, Transp, 0, 0)
    End Sub
    ''' <summary>
    ''' Greedy word wrap on single spaces. A word moves to a new line when the text so far plus that
    ''' word measures at least MaxSpace wide. A single word wider than MaxSpace is never split, and
    ''' text without spaces is returned as is.
    ''' </summary>
    Public Function TextWrap(ByVal g As Graphics, ByVal Text As String, ByVal fnt As Font, ByVal MaxSpace As Int32) As String
        Dim NewText As String = String.Empty
        Dim Spl() As String = Text.Split(Char.Parse(" "))

        If Spl.Length <= 1 Then
            NewText = Text
        Else
            Dim sizeTxt As Size
            For Each x As String In Text.Split(Char.Parse(" "))
                sizeTxt = (g.MeasureString(NewText.Trim & " " & x, fnt)).ToSize
                ' The check on written text stops a newline before the first word. The measured
                ' string includes earlier lines, so the width compared covers the whole block
                ' built so far.
                If sizeTxt.Width >= MaxSpace And NewText.Trim <> String.Empty Then
                    NewText &= Environment.NewLine
                End If
                NewText &= " " & x
            Next
        End If

        Return (NewText.Trim)

    End Function
    ''' <summary>
    ''' Fills a pill shape: a rectangle plus two circles of diameter Height centered on its left and
    ''' right edges. The ends therefore stick out Height/2 beyond Pos.X and Pos.X+Width.
    ''' </summary>
    Public Sub TextSubRect(ByRef g As Graphics, ByVal Brs As SolidBrush, ByVal Pos As Point, ByVal Width As Integer, ByVal Height As Integer)
        Dim rect As New Rectangle(Pos.X, Pos.Y, Width, Height)

        g.FillEllipse(Brs, CInt(rect.Left - (Height / 2)), rect.Y, Height, Height - 1)
        g.FillEllipse(Brs, CInt(rect.Right - (Height / 2)), rect.Y, Height, Height - 1)
        g.FillRectangle(Brs, rect)
    End Sub

    ''' <summary>
    ''' Draws Txt one character at a time with a moving highlight, then advances CharLight by one.
    ''' Calling it once per frame makes the band sweep across the text.
    ''' </summary>
    Public Sub WriteTextLights(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal PosTex As Point, ByRef CharLight As Integer, ByVal NumCharLight As Byte)
        Dim Cnt As Integer = 0
        Dim SizeCh As Size
        Dim Ch As String

        For Each Ch In Txt
            Dim CharBrs As SolidBrush
            ' Characters from CharLight-NumCharLight to CharLight are brightest, fading over three
            ' steps on each side. For example, with NumCharLight 2 and CharLight 5, indices 3-5
            ' are WhiteSmoke, 2 and 6 LightGray, 1 and 7 Silver, 0 and 8 DarkGray, and the rest
            ' Gray.
            If Cnt >= CharLight - NumCharLight And Cnt <= CharLight Then : CharBrs = New SolidBrush(Color.WhiteSmoke)
            ElseIf Cnt = CharLight - NumCharLight - 1 Or Cnt = CharLight + 1 Then : CharBrs = New SolidBrush(Color.LightGray)
            ElseIf Cnt = CharLight - NumCharLight - 2 Or Cnt = CharLight + 2 Then : CharBrs = New SolidBrush(Color.Silver)
            ElseIf Cnt = CharLight - NumCharLight - 3 Or Cnt = CharLight + 3 Then : CharBrs = New SolidBrush(Color.DarkGray)
            Else : CharBrs = New SolidBrush(Color.Gray)
            End If

            ' Spaces advance a fixed 10/DimScale pixels instead of being measured. Only Width is
            ' set, which is all the position update needs.
            If Ch = " " Then : SizeCh.Width = 10 / DimScale
            Else : SizeCh = g.MeasureString(Ch, Fnt).ToSize
            End If

            g.DrawString(Ch, Fnt, CharBrs, PosTex.X, PosTex.Y)
            CharBrs.Dispose()
            PosTex = New Point(PosTex.X + SizeCh.Width, PosTex.Y)

            Cnt += 1
        Next

        ' Once the band has passed the end plus 2*NumCharLight, CharLight restarts at
        ' -2*NumCharLight. The sweep then re-enters from before the first character.
        CharLight += 1
        If CharLight > Txt.Length + NumCharLight * 2 Then : CharLight = -NumCharLight * 2 : End If

    End Sub
    ''' <summary>
    ''' Uppercases the first character, and by default every character that follows a space. For
    ''' example, "ciao mondo" gives "Ciao Mondo", or "Ciao mondo" with FirstOnly. Other characters
    ''' keep their case.
    ''' </summary>
    Public Function ToFirstUpper(ByVal Text As String, Optional ByVal FirstOnly As Boolean = False) As String
        Dim NewText As String = String.Empty
        Dim Ch As String
        Dim FirstUpper As Boolean
        FirstUpper = True
        For Each Ch In Text
            If FirstUpper Then : NewText &= Ch.ToUpper : FirstUpper = False : Else : NewText &= Ch : End If
            If Ch = " " And FirstOnly = False Then : FirstUpper = True : End If
        Next
        Return NewText
    End Function

    ''' <summary>
    ''' The shadow is drawn first so the main text covers it. With both offsets 0 no shadow is
    ''' drawn.
    ''' </summary>
    Public Sub WriteShadowText(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal Col As SolidBrush, ByVal Shadow As SolidBrush, ByVal X As Integer, ByVal Y As Integer, ByVal OffsetX As Integer, ByVal OffsetY As Integer)

        If OffsetX <> 0 Or OffsetY <> 0 Then
            g.DrawString(Txt, Fnt, Shadow, X + OffsetX, Y + OffsetY)
        End If

        g.DrawString(Txt, Fnt, Col, X, Y)

    End Sub
    ''' <summary>
    ''' Align and LineAlign are matched case-insensitively against left/center/right and
    ''' top/center/bottom. An unrecognised word leaves that axis at the StringFormat default, Near.
    ''' Both strings must be non-Nothing.
    ''' </summary>
    Public Sub WriteShadowText(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal Col As SolidBrush, ByVal Shadow As SolidBrush, ByVal X As Integer, ByVal Y As Integer, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal Align As String, ByVal LineAlign As String)
        Dim drawFormat As New StringFormat()

        Select Case Align.ToLower
            Case "left" : drawFormat.Alignment = StringAlignment.Near
            Case "center" : drawFormat.Alignment = StringAlignment.Center
            Case "right" : drawFormat.Alignment = StringAlignment.Far
        End Select

        Select Case LineAlign.ToLower
            Case "top" : drawFormat.LineAlignment = StringAlignment.Near
            Case "center" : drawFormat.LineAlignment = StringAlignment.Center
            Case "bottom" : drawFormat.LineAlignment = StringAlignment.Far
        End Select

        If OffsetX <> 0 Or OffsetY <> 0 Then
            g.DrawString(Txt, Fnt, Shadow, X + OffsetX, Y + OffsetY, drawFormat)
        End If

        g.DrawString(Txt, Fnt, Col, X, Y, drawFormat)

    End Sub
    ''' <summary>
    ''' Same as the point overload, but text lays out and wraps inside TxtRect. The shadow uses the
    ''' same rectangle shifted by the offsets.
    ''' </summary>
    Public Sub WriteShadowText(ByRef g As Graphics, ByVal Txt As String, ByVal Fnt As Font, ByVal Col As SolidBrush, ByVal Shadow As SolidBrush, ByVal TxtRect As Rectangle, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal Align As String, ByVal LineAlign As String)
        Dim drawFormat As New StringFormat()

        Select Case Align.ToLower
            Case "left" : drawFormat.Alignment = StringAlignment.Near
            Case "center" : drawFormat.Alignment = StringAlignment.Center
            Case "right" : drawFormat.Alignment = StringAlignment.Far
        End Select
        Select Case LineAlign.ToLower
            Case "top" : drawFormat.LineAlignment = StringAlignment.Near
            Case "center" : drawFormat.LineAlignment = StringAlignment.Center
            Case "bottom" : drawFormat.LineAlignment = StringAlignment.Far
        End Select

        If OffsetX <> 0 Or OffsetY <> 0 Then
            Dim shadowrect As New Rectangle(TxtRect.X + OffsetX, TxtRect.Y + OffsetY, TxtRect.Width, TxtRect.Height)
            g.DrawString(Txt, Fnt, Shadow, shadowrect, drawFormat)
        End If

        g.DrawString(Txt, Fnt, Col, TxtRect, drawFormat)
    End Sub

#End Region

#End Region

#Region "Gestione Scripts/Programmi Esterni"
    ''' <summary>
    ''' Starts utils\minimize.exe from the program folder, with utils as its working directory,
    ''' without waiting for it to finish.
    ''' </summary>
    Public Sub MinimizeiAldato()
        Dim proc As New System.Diagnostics.Process
        proc.StartInfo.FileName = IO.Path.Combine(DirProgram, "utils\minimize.exe")
        proc.StartInfo.WorkingDirectory = IO.Path.Combine(DirProgram, "utils")
        proc.Start()
    End Sub

    ''' <summary>
    ''' Opens a file, URL, "ctlpnl" or "call:number" target. Other targets are accepted only if the
    ''' file exists as given or under \windows. An empty Link does nothing, and launch errors are
    ''' silently ignored.
    ''' </summary>
    Public Sub StartProgram(ByVal Link As String, ByVal LinkArgs As String)
        If Link <> String.Empty Then
            If IO.File.Exists(Link) Or IO.File.Exists(IO.Path.Combine("\windows", Link)) Or _
            Link.StartsWith("http://") Or Link.StartsWith("https://") Or Link = "ctlpnl" Or Link.StartsWith("call:") Then
                Try
                    If Link.StartsWith("call:") Then
                        Dim p As New Phone()
                        ' Dials the text after the first colon. For example, "call:555123" dials
                        ' 555123.
                        p.Talk(Link.Split(Char.Parse(":"))(1), False)
                        p = Nothing
                    Else
                        Dim proc As New System.Diagnostics.Process
                        proc.StartInfo.FileName = Link
                        proc.StartInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(Link)
                        ' Single quotes in the stored arguments become double quotes, so quoted
                        ' paths can be kept in settings. For example, 'a b.txt' is passed as "a
                        ' b.txt".
                        proc.StartInfo.Arguments = LinkArgs.Replace("'", Chr(34))
                        proc.Start()
                    End If

                Catch ex As Exception
                End Try
            Else
                MessageBox.Show("File """ & Link & """ not exist!", "Error")
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Returns the step to move this frame, not the new position. Each axis moves Speed toward
    ''' PosEnd, or the exact remaining distance if that is smaller. For example, from (0,0) to
    ''' (5,-20) at Speed 8 the step is (5,-8).
    ''' </summary>
    Public Function SlideTo(ByVal PosNow As Point, ByVal PosEnd As Point, ByVal Speed As Integer) As Point
        Dim Dif, MinDif As Point
        Dif = New Point(PosEnd.X - PosNow.X, PosEnd.Y - PosNow.Y)

        Select Case Dif.X
            Case Is > 0
                If Speed > Math.Abs(Dif.X) Then
                    MinDif.X = Dif.X
                Else : MinDif.X = Speed
                End If
            Case Is < 0
                If Speed > Math.Abs(Dif.X) Then
                    MinDif.X = Dif.X
                Else : MinDif.X = -Speed
                End If
            Case Else : MinDif.X = 0
        End Select

        Select Case Dif.Y
            Case Is > 0
                If Speed > Math.Abs(Dif.Y) Then
                    MinDif.Y = Dif.Y
                Else : MinDif.Y = Speed
                End If
            Case Is < 0
                If Speed > Math.Abs(Dif.Y) Then
                    MinDif.Y = Dif.Y
                Else : MinDif.Y = -Speed
                End If
            Case Else : MinDif.Y = 0
        End Select

        Return MinDif
    End Function

    ''' <summary>
    ''' Fits ImageSize inside SpaceSize keeping its aspect ratio, then centers it. For example,
    ''' 200x100 into 80x60 gives height 100*80\200=40 and width 80, so the rectangle is
    ''' (0,10,80,40). A zero ImageSize dimension raises DivideByZeroException from the integer
    ''' division.
    ''' </summary>
    Public Function ZoomImage(ByVal ImageSize As Size, ByVal SpaceSize As Size) As Rectangle
        Dim newHgt, newWdt As Integer
        'ridimensionamento
        If ImageSize.Width > ImageSize.Height Then
            If SpaceSize.Width > SpaceSize.Height Then
                newHgt = (ImageSize.Height * SpaceSize.Width) \ ImageSize.Width
                If newHgt > SpaceSize.Height Then : newHgt = SpaceSize.Height : End If
                newWdt = ImageSize.Width * newHgt \ ImageSize.Height
            Else
                newWdt = (ImageSize.Width * SpaceSize.Height) \ ImageSize.Height
                If newWdt > SpaceSize.Width Then : newWdt = SpaceSize.Width : End If
                newHgt = (ImageSize.Height * newWdt) \ ImageSize.Width
            End If
        Else
            If SpaceSize.Width > SpaceSize.Height Then
                newWdt = (ImageSize.Width * SpaceSize.Height) \ ImageSize.Height
                If newWdt > SpaceSize.Width Then : newWdt = SpaceSize.Width : End If
                newHgt = (ImageSize.Height * newWdt) \ ImageSize.Width
            Else
                newHgt = (ImageSize.Height * SpaceSize.Width) \ ImageSize.Width
                If newHgt > SpaceSize.Height Then : newHgt = SpaceSize.Height : End If
                newWdt = ImageSize.Width * newHgt \ ImageSize.Height
            End If
        End If

        ' Centering offsets use integer division. For FitImage they can be negative, which places
        ' the overflow equally outside both edges.
        Dim NewRect As New Rectangle _
            ((SpaceSize.Width - newWdt) \ 2, (SpaceSize.Height - newHgt) \ 2, newWdt, newHgt)

        Return NewRect
    End Function
    ''' <summary>
    ''' Scales ImageSize to cover SpaceSize completely, keeping its aspect ratio, and centers it so
    ''' the excess is cropped. For example, 200x100 into 80x60 becomes 120x60 at (-20,0).
    ''' </summary>
    Public Function FitImage(ByVal ImageSize As Size, ByVal SpaceSize As Size) As Rectangle
        Dim newHgt, newWdt As Integer
        'ridimensionamento
        If ImageSize.Width > ImageSize.Height Then
            If SpaceSize.Width > SpaceSize.Height Then
                newHgt = (ImageSize.Height * SpaceSize.Width) \ ImageSize.Width
                If newHgt < SpaceSize.Height Then : newHgt = SpaceSize.Height : End If
                newWdt = ImageSize.Width * newHgt \ ImageSize.Height
            Else
                newWdt = (ImageSize.Width * SpaceSize.Height) \ ImageSize.Height
                If newWdt < SpaceSize.Width Then : newWdt = SpaceSize.Width : End If
                newHgt = (ImageSize.Height * newWdt) \ ImageSize.Width
            End If
        Else
            If SpaceSize.Width > SpaceSize.Height Then
                newWdt = (ImageSize.Width * SpaceSize.Height) \ ImageSize.Height
                If newWdt < SpaceSize.Width Then : newWdt = SpaceSize.Width : End If
                newHgt = (ImageSize.Height * newWdt) \ ImageSize.Width
            Else
                newHgt = (ImageSize.Height * SpaceSize.Width) \ ImageSize.Width
                If newHgt < SpaceSize.Height Then : newHgt = SpaceSize.Height : End If
                newWdt = ImageSize.Width * newHgt \ ImageSize.Height
            End If
        End If

        Dim NewRect As New Rectangle _
            ((SpaceSize.Width - newWdt) \ 2, (SpaceSize.Height - newHgt) \ 2, newWdt, newHgt)

        Return NewRect
    End Function

    ''' <summary>
    ''' ByRef lets the caller's variable be set to Nothing after disposal, so repeated calls are
    ''' harmless.
    ''' </summary>
    Public Sub DestroyBmp(ByRef bmp As Bitmap)
        If Not bmp Is Nothing Then : bmp.Dispose() : bmp = Nothing : End If
    End Sub
    ''' <summary>
    ''' Shows the configuration dialog modally with the wait cursor around loading. It then reloads
    ''' the program through drateTix.LoadiAldato once the dialog is disposed.
    ''' </summary>
    Public Sub OpenSettings()
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()

        Using f As New drateTix2Library.Configurator

            Cursor.Current = Cursors.Default
            Cursor.Hide()
            f.SettingsOps = SettingsOps
            ' The dialog is windowed with the taskbar shown, or maximized with it hidden,
            ' following the current TaskBar setting. The input panel is shown for text entry.
            If TaskBar Then : f.WindowState = FormWindowState.Normal : ShowTaskBar() : Else : f.WindowState = FormWindowState.Maximized : HideTaskBar() : End If
            ShowSIP()
            f.ShowDialog()
            ' TaskBar is read again after the dialog closes, so the taskbar follows whatever value
            ' it holds then.
            If TaskBar Then : ShowTaskBar() : Else : HideTaskBar() : End If
            HideSIP()
            Cursor.Current = Cursors.WaitCursor
            Cursor.Show()
        End Using

        drateTix.LoadiAldato(Nothing, Nothing)

        Cursor.Current = Cursors.Default
        Cursor.Hide()
    End Sub
    ''' <summary>
    ''' Only sets shared state: the link to open, empty arguments, and an opening animation in
    ''' white. Nothing here launches the link itself.
    ''' </summary>
    Public Sub Donate()
        OpenAnim = True
        Config.Link = "https://www.paypal.com/cgi-bin/webscr?cmd=_donations&business=donations%40mail%2eexample&item_name=drateTix&no_shipping=1&tax=0&currency_code=EUR&lc=IT&bn=PP%2dDonationsBF&charset=UTF%2d8"
        LinkArgs = ""
        OpenAnimColor = brsWhite
    End Sub
    Public Sub ShowAbout()
        About.ShowDialog()
    End Sub

    ''' <summary>
    ''' Draws a count badge at the top-right of Rect for one notification type. The Calendar type
    ''' also draws the weekday and day number. Unknown types, zero counts and empty counts draw no
    ''' badge.
    ''' </summary>
    Public Sub DrawNotify(ByRef g As Graphics, ByVal TypeNotify As String, ByVal Rect As Rectangle, ByVal BtnPush As Boolean)
        Dim TxtNot As String = String.Empty
        Select Case TypeNotify
            Case "Phone" : TxtNot = (SystemState.PhoneMissedCalls)
            Case "SMS" : TxtNot = (SystemState.MessagingSmsUnread)
            Case "MMS" : TxtNot = (SystemState.MessagingMmsUnread)
            Case "VoiceMail" : TxtNot = (SystemState.MessagingVoiceMailTotalUnread)
            Case "Mail" : TxtNot = (SystemState.MessagingTotalEmailUnread)
            Case "Calendar"
                ' Fonts shrink by 20% while the button is pressed.
                Using FntCalTop As New Font(FontName, TextSizeCalTop - IIf(BtnPush, TextSizeCalTop * 0.2, 0), FontStyle.Bold), _
                      FntCalCenter As New Font(FontName, TextSizeCalCenter - IIf(BtnPush, TextSizeCalCenter * 0.2, 0), FontStyle.Bold)
                    WriteShadowText(g, Format(Now, "dddd").ToLower, FntCalTop, _
                        TextColorCalTop, TextColorCalTop, Rect.Left + Rect.Width \ 2, Rect.Top + 16 / DimScale, _
                        0, 0, "Center", "Center")

                    WriteShadowText(g, Now.Day, FntCalCenter, _
                       TextColorCalCenter, TextColorCalCenter, Rect.Left + Rect.Width \ 2, Rect.Top + 10 / DimScale + Rect.Height \ 2, _
                       0, 0, "Center", "Center")
                End Using

                ' The appointment count comes from the registry. If it is 0 or empty, the badge
                ' shows 1 when a next appointment subject exists, else nothing.
                TxtNot = CType(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\System\State\Appointments\List", "Count", 0), String)
                If TxtNot = "0" Or TxtNot = String.Empty Then _
                    TxtNot = IIf(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\System\State\Appointments\Next", "Subject", String.Empty) <> String.Empty, 1, 0)

            Case "Task" : TxtNot = (SystemState.TasksActive)
        End Select
        If TxtNot <> String.Empty And TxtNot <> "0" Then

            ' Counts of two or more characters get the big badge image, single digits the little
            ' one. The text is centered on the badge and nudged down by a tenth of its height.
            If TxtNot.Length > 1 Then
                ' The badge overhangs the corner. For example, a 24-pixel-wide big badge with
                ' Rect.Right 100 starts at x=100-24/1.2=80, and a quarter of its height sits above
                ' Rect.Top.
                Dim NotPos As New Point(Rect.Right - NotifyBigBmp.Width / 1.2, Rect.Top - NotifyBigBmp.Height / 4)
                ia.SetColorKey(NotifyBigBmp.GetPixel(0, 0), NotifyBigBmp.GetPixel(0, 0))
                g.DrawImage(NotifyBigBmp, New Rectangle(NotPos.X, NotPos.Y, NotifyBigBmp.Width, NotifyBigBmp.Height), 0, 0, NotifyBigBmp.Width, NotifyBigBmp.Height, GraphicsUnit.Pixel, ia)
                Dim txtSize As Size = (g.MeasureString(TxtNot, FntNotify)).ToSize

                WriteShadowText(g, TxtNot, FntNotify, brsWhite, brsWhite, NotPos.X + (NotifyBigBmp.Width - txtSize.Width) \ 2, NotPos.Y + (txtSize.Height \ 10), 0, 0)
            Else
                Dim NotPos As New Point(Rect.Right - NotifyLittleBmp.Width / 1.4, Rect.Top - NotifyLittleBmp.Height / 4)
                ia.SetColorKey(NotifyLittleBmp.GetPixel(0, 0), NotifyLittleBmp.GetPixel(0, 0))
                g.DrawImage(NotifyLittleBmp, New Rectangle(NotPos.X, NotPos.Y, NotifyLittleBmp.Width, NotifyLittleBmp.Height), 0, 0, NotifyLittleBmp.Width, NotifyLittleBmp.Height, GraphicsUnit.Pixel, ia)
                Dim txtSize As Size = (g.MeasureString(TxtNot, FntNotify)).ToSize

                WriteShadowText(g, TxtNot, FntNotify, brsWhite, brsWhite, NotPos.X + (NotifyLittleBmp.Width - txtSize.Width) \ 2, NotPos.Y + (txtSize.Height \ 10), 0, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors are swallowed and the result defaults to empty. The "" default only covers a missing
    ''' value name; when the key itself is absent, GetValue yields Nothing.
    ''' </summary>
    Public Function GetMyReg(ByVal NameVal As String) As String
        Dim StrReg As String = String.Empty
        Try
            StrReg = CType(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\DorriBex\jalveTo", NameVal, ""), String)
        Catch ex As Exception
        End Try
        Return StrReg
    End Function
    Public Sub SetMyReg(ByVal NameVal As String, ByVal Val As String)
        ' Registry.SetValue rejects a null value, so Nothing is stored as an empty string.
        If Val Is Nothing Then : Val = String.Empty : End If
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\DorriBex\jalveTo", NameVal, Val)
    End Sub
    ''' <summary>
    ''' Removes the whole settings key, including any subkeys.
    ''' </summary>
    Public Sub DelMyReg()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("Software\DorriBex\jalveTo")
    End Sub

    ''' <summary>
    ''' True when Int32.Parse accepts s. For example, " 42 " is True, while "4.0", "2147483648", ""
    ''' and Nothing are False.
    ''' </summary>
    Public Function IsInteger(ByVal s As String) As Boolean
        Try
            Int32.Parse(s)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' On equal values MinValue returns First and MaxValue returns Second. Because comparisons with
    ''' NaN are False, the same branches are taken when either value is NaN.
    ''' </summary>
    Public Function MinValue(ByVal First As Single, ByVal Second As Single) As Single
        If First > Second Then
            Return Second
        Else
            Return First
        End If
    End Function
    Public Function MaxValue(ByVal First As Single, ByVal Second As Single) As Single
        If First > Second Then
            Return First
        Else
            Return Second
        End If
    End Function

    ''' <summary>
    ''' Drops the last backslash-separated part. For example, "\Windows\Start Menu" gives "\Windows"
    ''' and "\Windows" gives "\", while "\" is returned unchanged. A trailing backslash counts as an
    ''' empty last part, so "\Windows\" gives "\Windows", and a name without backslashes gives "".
    ''' </summary>
    Public Function GetParentDir(ByVal Dir As String) As String
        Dim DirSpl() As String
        Dim NewDir As String = String.Empty
        DirSpl = Dir.Split(Char.Parse("\"))
        If DirSpl.Length = 2 AndAlso DirSpl(1) = String.Empty Then
            NewDir = Dir
        Else
            For i As Integer = 0 To DirSpl.Length - 2
                NewDir &= DirSpl(i) & "\"
            Next
            If NewDir.Length > 1 AndAlso NewDir.EndsWith("\") Then : NewDir = NewDir.Substring(0, NewDir.Length - 1) : End If
        End If
        Return NewDir
    End Function

End Module
