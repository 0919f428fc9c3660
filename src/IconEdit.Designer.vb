<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IconEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnMenu = New System.Windows.Forms.MainMenu()
        Me.mnuOk = New System.Windows.Forms.MenuItem()
        Me.mnuCancel = New System.Windows.Forms.MenuItem()
        Me.pbTop = New System.Windows.Forms.PictureBox()
        Me.pctBack = New System.Windows.Forms.PictureBox()
        Me.IconType = New System.Windows.Forms.ComboBox()
        Me.lblIconType = New System.Windows.Forms.Label()
        Me.IconOpenAnimationColor = New System.Windows.Forms.Button()
        Me.IconName = New System.Windows.Forms.TextBox()
        Me.lblIconName = New System.Windows.Forms.Label()
        Me.IconLinkBrowse = New System.Windows.Forms.Button()
        Me.IconImmBrowse = New System.Windows.Forms.Button()
        Me.IconLinkDel = New System.Windows.Forms.Button()
        Me.IconImmDel = New System.Windows.Forms.Button()
        Me.IconLinkArgsDel = New System.Windows.Forms.Button()
        Me.IconOpenAnimation = New System.Windows.Forms.CheckBox()
        Me.lblIconOpenAnimation = New System.Windows.Forms.Label()
        Me.IconLinkArgs = New System.Windows.Forms.TextBox()
        Me.lblIconLinkArgs = New System.Windows.Forms.Label()
        Me.IconLink = New System.Windows.Forms.TextBox()
        Me.lblIconLink = New System.Windows.Forms.Label()
        Me.IconImm = New System.Windows.Forms.TextBox()
        Me.lblIconImm = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'mnMenu
        '
        Me.mnMenu.MenuItems.Add(Me.mnuOk)
        Me.mnMenu.MenuItems.Add(Me.mnuCancel)
        '
        'mnuOk
        '
        Me.mnuOk.Text = "Ok"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "Cancel"
        '
        'pbTop
        '
        Me.pbTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbTop.Location = New System.Drawing.Point(0, 0)
        Me.pbTop.Name = "pbTop"
        Me.pbTop.Size = New System.Drawing.Size(240, 40)
        Me.pbTop.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pctBack
        '
        Me.pctBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pctBack.Location = New System.Drawing.Point(0, 40)
        Me.pctBack.Name = "pctBack"
        Me.pctBack.Size = New System.Drawing.Size(240, 228)
        Me.pctBack.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'IconType
        '
        Me.IconType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconType.Items.Add("Normal")
        Me.IconType.Items.Add("Phone")
        Me.IconType.Items.Add("SMS")
        Me.IconType.Items.Add("MMS")
        Me.IconType.Items.Add("Mail")
        Me.IconType.Items.Add("VoiceMail")
        Me.IconType.Items.Add("Calendar")
        Me.IconType.Items.Add("Task")
        Me.IconType.Location = New System.Drawing.Point(92, 72)
        Me.IconType.Name = "IconType"
        Me.IconType.Size = New System.Drawing.Size(98, 22)
        Me.IconType.TabIndex = 24
        '
        'lblIconType
        '
        Me.lblIconType.BackColor = System.Drawing.Color.White
        Me.lblIconType.Location = New System.Drawing.Point(6, 73)
        Me.lblIconType.Name = "lblIconType"
        Me.lblIconType.Size = New System.Drawing.Size(81, 18)
        Me.lblIconType.Text = "Type"
        '
        'IconOpenAnimationColor
        '
        Me.IconOpenAnimationColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconOpenAnimationColor.Location = New System.Drawing.Point(153, 179)
        Me.IconOpenAnimationColor.Name = "IconOpenAnimationColor"
        Me.IconOpenAnimationColor.Size = New System.Drawing.Size(37, 20)
        Me.IconOpenAnimationColor.TabIndex = 22
        '
        'IconName
        '
        Me.IconName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconName.Location = New System.Drawing.Point(92, 47)
        Me.IconName.Name = "IconName"
        Me.IconName.Size = New System.Drawing.Size(98, 21)
        Me.IconName.TabIndex = 23
        '
        'lblIconName
        '
        Me.lblIconName.BackColor = System.Drawing.Color.White
        Me.lblIconName.Location = New System.Drawing.Point(6, 47)
        Me.lblIconName.Name = "lblIconName"
        Me.lblIconName.Size = New System.Drawing.Size(81, 20)
        Me.lblIconName.Text = "Name"
        '
        'IconLinkBrowse
        '
        Me.IconLinkBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconLinkBrowse.Location = New System.Drawing.Point(214, 124)
        Me.IconLinkBrowse.Name = "IconLinkBrowse"
        Me.IconLinkBrowse.Size = New System.Drawing.Size(18, 20)
        Me.IconLinkBrowse.TabIndex = 32
        Me.IconLinkBrowse.Text = ">"
        '
        'IconImmBrowse
        '
        Me.IconImmBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconImmBrowse.Location = New System.Drawing.Point(214, 98)
        Me.IconImmBrowse.Name = "IconImmBrowse"
        Me.IconImmBrowse.Size = New System.Drawing.Size(18, 20)
        Me.IconImmBrowse.TabIndex = 29
        Me.IconImmBrowse.Text = ">"
        '
        'IconLinkDel
        '
        Me.IconLinkDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconLinkDel.Location = New System.Drawing.Point(192, 124)
        Me.IconLinkDel.Name = "IconLinkDel"
        Me.IconLinkDel.Size = New System.Drawing.Size(18, 20)
        Me.IconLinkDel.TabIndex = 31
        Me.IconLinkDel.Text = "X"
        '
        'IconImmDel
        '
        Me.IconImmDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconImmDel.Location = New System.Drawing.Point(192, 98)
        Me.IconImmDel.Name = "IconImmDel"
        Me.IconImmDel.Size = New System.Drawing.Size(18, 20)
        Me.IconImmDel.TabIndex = 27
        Me.IconImmDel.Text = "X"
        '
        'IconLinkArgsDel
        '
        Me.IconLinkArgsDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconLinkArgsDel.Location = New System.Drawing.Point(192, 151)
        Me.IconLinkArgsDel.Name = "IconLinkArgsDel"
        Me.IconLinkArgsDel.Size = New System.Drawing.Size(18, 20)
        Me.IconLinkArgsDel.TabIndex = 34
        Me.IconLinkArgsDel.Text = "X"
        '
        'IconOpenAnimation
        '
        Me.IconOpenAnimation.BackColor = System.Drawing.Color.White
        Me.IconOpenAnimation.Location = New System.Drawing.Point(118, 179)
        Me.IconOpenAnimation.Name = "IconOpenAnimation"
        Me.IconOpenAnimation.Size = New System.Drawing.Size(29, 20)
        Me.IconOpenAnimation.TabIndex = 35
        '
        'lblIconOpenAnimation
        '
        Me.lblIconOpenAnimation.BackColor = System.Drawing.Color.White
        Me.lblIconOpenAnimation.Location = New System.Drawing.Point(6, 179)
        Me.lblIconOpenAnimation.Name = "lblIconOpenAnimation"
        Me.lblIconOpenAnimation.Size = New System.Drawing.Size(106, 20)
        Me.lblIconOpenAnimation.Text = "Open animation"
        '
        'IconLinkArgs
        '
        Me.IconLinkArgs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconLinkArgs.Location = New System.Drawing.Point(92, 151)
        Me.IconLinkArgs.Name = "IconLinkArgs"
        Me.IconLinkArgs.Size = New System.Drawing.Size(98, 21)
        Me.IconLinkArgs.TabIndex = 33
        '
        'lblIconLinkArgs
        '
        Me.lblIconLinkArgs.BackColor = System.Drawing.Color.White
        Me.lblIconLinkArgs.Location = New System.Drawing.Point(6, 151)
        Me.lblIconLinkArgs.Name = "lblIconLinkArgs"
        Me.lblIconLinkArgs.Size = New System.Drawing.Size(81, 20)
        Me.lblIconLinkArgs.Text = "Arguments"
        '
        'IconLink
        '
        Me.IconLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconLink.Location = New System.Drawing.Point(92, 124)
        Me.IconLink.Name = "IconLink"
        Me.IconLink.Size = New System.Drawing.Size(98, 21)
        Me.IconLink.TabIndex = 30
        '
        'lblIconLink
        '
        Me.lblIconLink.BackColor = System.Drawing.Color.White
        Me.lblIconLink.Location = New System.Drawing.Point(6, 123)
        Me.lblIconLink.Name = "lblIconLink"
        Me.lblIconLink.Size = New System.Drawing.Size(81, 20)
        Me.lblIconLink.Text = "Link"
        '
        'IconImm
        '
        Me.IconImm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IconImm.Location = New System.Drawing.Point(92, 98)
        Me.IconImm.Name = "IconImm"
        Me.IconImm.Size = New System.Drawing.Size(98, 21)
        Me.IconImm.TabIndex = 25
        '
        'lblIconImm
        '
        Me.lblIconImm.BackColor = System.Drawing.Color.White
        Me.lblIconImm.Location = New System.Drawing.Point(6, 99)
        Me.lblIconImm.Name = "lblIconImm"
        Me.lblIconImm.Size = New System.Drawing.Size(81, 20)
        Me.lblIconImm.Text = "Image"
        '
        'IconEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.IconType)
        Me.Controls.Add(Me.lblIconType)
        Me.Controls.Add(Me.IconOpenAnimationColor)
        Me.Controls.Add(Me.IconName)
        Me.Controls.Add(Me.lblIconName)
        Me.Controls.Add(Me.IconLinkBrowse)
        Me.Controls.Add(Me.IconImmBrowse)
        Me.Controls.Add(Me.IconLinkDel)
        Me.Controls.Add(Me.IconImmDel)
        Me.Controls.Add(Me.IconLinkArgsDel)
        Me.Controls.Add(Me.IconOpenAnimation)
        Me.Controls.Add(Me.lblIconOpenAnimation)
        Me.Controls.Add(Me.IconLinkArgs)
        Me.Controls.Add(Me.lblIconLinkArgs)
        Me.Controls.Add(Me.IconLink)
        Me.Controls.Add(Me.lblIconLink)
        Me.Controls.Add(Me.IconImm)
        Me.Controls.Add(Me.lblIconImm)
        Me.Controls.Add(Me.pctBack)
        Me.Controls.Add(Me.pbTop)
        Me.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.Menu = Me.mnMenu
        Me.Name = "IconEdit"
        Me.Text = "drateTix 2 - Edit icon"
        Me.ResumeLayout(False)

    End Sub
    Private mnMenu As System.Windows.Forms.MainMenu
    Friend WithEvents pbTop As System.Windows.Forms.PictureBox
    Friend WithEvents mnuOk As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents pctBack As System.Windows.Forms.PictureBox
    Friend WithEvents IconType As System.Windows.Forms.ComboBox
    Friend WithEvents lblIconType As System.Windows.Forms.Label
    Friend WithEvents IconOpenAnimationColor As System.Windows.Forms.Button
    Friend WithEvents IconName As System.Windows.Forms.TextBox
    Friend WithEvents lblIconName As System.Windows.Forms.Label
    Friend WithEvents IconLinkBrowse As System.Windows.Forms.Button
    Friend WithEvents IconImmBrowse As System.Windows.Forms.Button
    Friend WithEvents IconLinkDel As System.Windows.Forms.Button
    Friend WithEvents IconImmDel As System.Windows.Forms.Button
    Friend WithEvents IconLinkArgsDel As System.Windows.Forms.Button
    Friend WithEvents IconOpenAnimation As System.Windows.Forms.CheckBox
    Friend WithEvents lblIconOpenAnimation As System.Windows.Forms.Label
    Friend WithEvents IconLinkArgs As System.Windows.Forms.TextBox
    Friend WithEvents lblIconLinkArgs As System.Windows.Forms.Label
    Friend WithEvents IconLink As System.Windows.Forms.TextBox
    Friend WithEvents lblIconLink As System.Windows.Forms.Label
    Friend WithEvents IconImm As System.Windows.Forms.TextBox
    Friend WithEvents lblIconImm As System.Windows.Forms.Label
End Class
