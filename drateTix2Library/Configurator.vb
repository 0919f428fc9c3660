''' <summary>
''' Lists every setting of SettingsOps with its value in a grid. Ok stores the values and saves
''' the file; Cancel leaves SettingsOps and the file as they were.
''' </summary>
Public Class Configurator
    Public SettingsOps As Settings

    Private Sub Configurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        For Each n As String In SettingsOps.Names
            dgvSettings.Rows.Add(n, SettingsOps.GetSetting(n))
        Next
    End Sub

    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Me.Close()
    End Sub

    Private Sub mnuOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOk.Click
        ' A cell still being edited is committed first. FormattedValue gives "" for an emptied cell.
        dgvSettings.EndEdit()
        For Each r As DataGridViewRow In dgvSettings.Rows
            SettingsOps.SetSetting(r.Cells(0).Value, r.Cells(1).FormattedValue)
        Next
        SettingsOps.Save()
        Me.Close()
    End Sub
End Class
