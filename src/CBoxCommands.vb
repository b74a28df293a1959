Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The command that the CAD host calls: shows the module's settings and, on OK, runs it on the
''' active drawing.
''' </summary>
Public Class CBoxCommands

    ''' <summary>
    ''' A new module is created on each run, so values edited in the grid last only for this
    ''' command.
    ''' </summary>
    <CommandMethod("CBOXDAEMMUNG")>
    Public Sub CBoxDaemmung()
        Dim CBoxModule As New AcScriptObjects_USERSPECRENNER_Daemmung
        Using SettingsForm As New Form, SettingsGrid As New PropertyGrid, OKButton As New Button, CancelButton As New Button
            SettingsForm.Text = CBoxModule.AcScriptItemName_DISPLAY
            SettingsGrid.Dock = DockStyle.Fill
            ' The grid edits the module's public properties in place and hides members marked
            ' Browsable(False).
            SettingsGrid.SelectedObject = CBoxModule
            OKButton.Text = "OK"
            OKButton.DialogResult = DialogResult.OK
            OKButton.Dock = DockStyle.Bottom
            CancelButton.Text = "Cancel"
            CancelButton.DialogResult = DialogResult.Cancel
            CancelButton.Dock = DockStyle.Bottom
            ' Docking starts from the last control added, so Cancel sits lowest, OK above it, and
            ' the grid, added first, fills the rest.
            SettingsForm.Controls.AddRange({SettingsGrid, OKButton, CancelButton})
            SettingsForm.AcceptButton = OKButton
            SettingsForm.CancelButton = CancelButton
            ' Esc or closing the window returns Cancel, so the module does not run.
            If SettingsForm.ShowDialog() = DialogResult.OK Then
                CBoxModule.executeFunction(Application.DocumentManager.MdiActiveDocument)
            End If
        End Using
    End Sub

End Class
