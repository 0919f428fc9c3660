<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Configurator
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnMenu = New System.Windows.Forms.MainMenu()
        Me.mnuOk = New System.Windows.Forms.MenuItem()
        Me.mnuCancel = New System.Windows.Forms.MenuItem()
        Me.dgvSettings = New System.Windows.Forms.DataGridView()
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
        'dgvSettings
        '
        Me.dgvSettings.AllowUserToAddRows = False
        Me.dgvSettings.AllowUserToDeleteRows = False
        Me.dgvSettings.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvSettings.Columns.Add("SettingName", "Name")
        Me.dgvSettings.Columns.Add("SettingValue", "Value")
        Me.dgvSettings.Columns(0).ReadOnly = True
        Me.dgvSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSettings.Name = "dgvSettings"
        Me.dgvSettings.RowHeadersVisible = False
        '
        'Configurator
        '
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.dgvSettings)
        Me.Menu = Me.mnMenu
        Me.Name = "Configurator"
        Me.Text = "drateTix 2 - Settings"
        Me.ResumeLayout(False)

    End Sub
    Private mnMenu As System.Windows.Forms.MainMenu
    Friend WithEvents mnuOk As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents dgvSettings As System.Windows.Forms.DataGridView
End Class
