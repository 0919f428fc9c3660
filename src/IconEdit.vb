' Edits one entry of Config.SettingsOps.Icons, chosen by IDIcon, through form controls that hold a
' working copy of its fields. Load draws a header showing the entry's name and fills the controls
' from the entry. The browse, clear and colour handlers change only the controls. mnuOk writes
' every control back to the entry and saves the settings, while Cancel just closes. The single
' file dialog and colour dialog are shared by all handlers and disposed when the form closes.
Imports System.IO

Public Class IconEdit
    ''' <summary>
    ''' Both browse handlers reuse this one dialog. Its currentPath changes only when the field's
    ''' folder exists, so otherwise it opens where the last browse left it.
    ''' </summary>
    Dim FileDialog As New drateTix2Library.OpenFileDialogEx
    Dim ColorDialog As New drateTix2Library.ColorDialogEx
    ''' <summary>
    ''' The caller must set this before the form loads, because Load and mnuOk both index
    ''' Config.SettingsOps.Icons with it.
    ''' </summary>
    Public IDIcon As Integer

    Private Sub IconEdit_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Disposes both dialogs owned by the form, then forces a collection and waits for pending
        ' finalizers before closing completes.
        FileDialog.Dispose()
        FileDialog = Nothing
        ColorDialog.Dispose()
        ColorDialog = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
    Private Sub IconEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bmpTopBack As Bitmap
        ' The header bitmap matches pbTop's size, and the BackTop resource is stretched from its
        ' full size to fill it.
        bmpTopBack = New Bitmap(pbTop.Width, pbTop.Height)
        Using g As Graphics = Graphics.FromImage(bmpTopBack)
            g.DrawImage(My.Resources.BackTop, New Rectangle(0, 0, pbTop.Width, pbTop.Height), New Rectangle(0, 0, My.Resources.BackTop.Width, My.Resources.BackTop.Height), GraphicsUnit.Pixel)
            Dim stringa As String = Config.SettingsOps.Icons(IDIcon).Name
            Dim size As Size = g.MeasureString(stringa, Font).ToSize
            ' Integer division centres the name: a 240-pixel box and a 100-pixel string give x =
            ' (240 - 100) \ 2 = 70.
            Utility.WriteShadowText(g, stringa, Font, Config.brsWhite, Config.brsGray, (pbTop.Width - size.Width) \ 2, (pbTop.Height - size.Height) \ 2, 0, -2)
        End Using
        ' The previous header image goes through DestroyBmp before the new bitmap takes its place.
        Utility.DestroyBmp(pbTop.Image)
        pbTop.Image = bmpTopBack
        pctBack.Image = My.Resources.BackTab
        With Config.SettingsOps.Icons(IDIcon)
            Me.IconName.Text = .Name
            Me.IconType.Text = .Type
            Me.IconImm.Text = .Image
            Me.IconLink.Text = .Link
            Me.IconLinkArgs.Text = .LinkArgs
            Me.IconOpenAnimation.Checked = .OpenAnimation
            Me.IconOpenAnimationColor.BackColor = .OpenAnimationColor
        End With
        ' Both dialogs open with the same window state as this form.
        FileDialog.WindowState = Me.WindowState
        ColorDialog.WindowState = Me.WindowState
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.Close()
    End Sub

    Private Sub mnuOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOk.Click
        ' Values reach the settings entry only here. Closing by any other route leaves the entry
        ' as it was.
        With Config.SettingsOps.Icons(IDIcon)
            .Name = Me.IconName.Text
            .Type = Me.IconType.Text
            .Image = Me.IconImm.Text
            .Link = Me.IconLink.Text
            .LinkArgs = Me.IconLinkArgs.Text
            .OpenAnimation = Me.IconOpenAnimation.Checked
            .OpenAnimationColor = Me.IconOpenAnimationColor.BackColor
        End With
        Config.SettingsOps.Save()
        Me.Close()
    End Sub

    Private Sub IconImmDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconImmDel.Click
        Me.IconImm.Text = String.Empty
    End Sub

    Private Sub IconLinkDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconLinkDel.Click
        Me.IconLink.Text = String.Empty
    End Sub

    Private Sub IconLinkArgsDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconLinkArgsDel.Click
        Me.IconLinkArgs.Text = String.Empty
    End Sub

    Private Sub IconOpenAnimationColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconOpenAnimationColor.Click
        ColorDialog.SelColor = Me.IconOpenAnimationColor.BackColor
        ColorDialog.ShowDialog()
        ' If the dialog returns an empty colour, the current swatch is kept.
        If Not ColorDialog.SelColor.IsEmpty Then Me.IconOpenAnimationColor.BackColor = ColorDialog.SelColor
    End Sub

    Private Sub IconImmBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconImmBrowse.Click
        FileDialog.Filter = "*.*"
        If Me.IconImm.Text <> String.Empty Then
            If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Me.IconImm.Text)) Then FileDialog.currentPath = System.IO.Path.GetDirectoryName(Me.IconImm.Text)
        End If
        FileDialog.ShowDialog()
        ' An empty FileName leaves the field unchanged.
        If FileDialog.FileName <> String.Empty Then
            Me.IconImm.Text = FileDialog.FileName
        End If
    End Sub

    Private Sub IconLinkBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconLinkBrowse.Click
        FileDialog.Filter = "*.*"
        If Me.IconLink.Text <> String.Empty Then
            If System.IO.Directory.Exists(Path.GetDirectoryName(Me.IconLink.Text)) Then FileDialog.currentPath = Path.GetDirectoryName(Me.IconLink.Text)
        End If
        FileDialog.ShowDialog()
        If FileDialog.FileName <> String.Empty Then
            Me.IconLink.Text = FileDialog.FileName
            ' The link field is already updated at this point. Answering No keeps the current
            ' image path.
            If MessageBox.Show("You want change the image of icon?", "Request confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                If Directory.Exists(Config.DirIconsCache) = False Then Directory.CreateDirectory(Config.DirIconsCache)
                Dim icon As Bitmap
                Dim FilenameNoExt As String = String.Empty
                Dim filename As String = String.Empty
                ' For example, "C:\Apps\tool.exe" first loses its extension, then ":", "\" and "/"
                ' become "_", giving "C__Apps_tool".
                FilenameNoExt = Path.ChangeExtension(IconLink.Text, Nothing).Replace(":", "_").Replace("\", "_").Replace("/", "_")
                ' The bitmap size comes from the IconWidth and IconHeight settings, converted with
                ' CInt.
                icon = Utility.FileToBMP(Me.IconLink.Text, True, CInt(Config.SettingsOps.GetSetting("IconWidth")), CInt(Config.SettingsOps.GetSetting("IconHeight")), Nothing, True)
                If Not icon Is Nothing Then
                    ' The cache file is named after the program's whole path, so \a\app.exe and
                    ' \b\app.exe write _a_app.png and _b_app.png in the cache folder.
                    filename = IO.Path.Combine(Config.DirIconsCache, FilenameNoExt & ".png")
                    icon.Save(filename, Drawing.Imaging.ImageFormat.Png)
                    Utility.DestroyBmp(icon)
                    ' Only the text box points at the cached PNG. The entry gets it if OK is
                    ' pressed.
                    Me.IconImm.Text = filename
                Else
                    ' When no bitmap comes back, the new link stays but the image path is
                    ' unchanged.
                    MessageBox.Show("Problem in extraction image!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
            End If
        End If
    End Sub
End Class
