''' <summary>
''' Loads the saved InPaws and UnQuill paths, the InPaws z value and each tool's automation flag
''' into the form, lets the user edit them or browse for the executables, and writes them back to
''' My.Settings when btnClose is clicked. Each tool's checkbox enables or disables that tool's text
''' boxes through UpdateBoxes or UpdateQBoxes. This happens both on load and whenever the checkbox
''' changes.
''' </summary>
Public Class frmSettings

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Blank boxes leave the stored value as it was, so this form cannot clear a path, while
        ' both automation flags are always written.
        If txtInPawsPath.Text <> "" Then My.Settings.InPawsLocation = txtInPawsPath.Text
        If txtInPawsOutput.Text <> "" Then My.Settings.InPawsOutputPath = txtInPawsOutput.Text
        If txtzvalue.Text <> "" Then My.Settings.InPaws128zsetting = txtzvalue.Text
        If chkInPawsAutomate.Checked Then
            My.Settings.AutomateInPaws = True
        Else
            My.Settings.AutomateInPaws = False
        End If
        If txtUnQuillPath.Text <> "" Then My.Settings.UnQuillLocation = txtUnQuillPath.Text
        If txtUnQuillOutput.Text <> "" Then My.Settings.UnQuillOutputPath = txtUnQuillOutput.Text
        If chkUnQuillAutomate.Checked Then
            My.Settings.AutomateUnQuill = True
        Else
            My.Settings.AutomateUnQuill = False
        End If
        ' Save writes the values to the user settings store before the form closes.
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub btnSelectInPaws_Click(sender As Object, e As EventArgs) Handles btnSelectInPaws.Click
        Dim iFileDialog As OpenFileDialog = New OpenFileDialog
        iFileDialog.Filter = "InPaws (*.exe)|*.exe"
        ' RestoreDirectory puts the process's current directory back after the dialog closes, so
        ' browsing here does not shift relative paths used elsewhere.
        iFileDialog.RestoreDirectory = True
        If iFileDialog.ShowDialog() = DialogResult.OK Then
            txtInPawsPath.Text = iFileDialog.FileName
        End If
    End Sub

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtInPawsPath.Text = My.Settings.InPawsLocation
        txtInPawsOutput.Text = My.Settings.InPawsOutputPath
        txtzvalue.Text = My.Settings.InPaws128zsetting
        ' Setting Checked raises CheckedChanged, which calls UpdateBoxes too; the explicit call
        ' covers the case where Checked already holds that value and no event fires.
        If My.Settings.AutomateInPaws = True Then
            chkInPawsAutomate.Checked = True
            UpdateBoxes(True)
        Else
            chkInPawsAutomate.Checked = False
            UpdateBoxes(False)
        End If
        txtUnQuillPath.Text = My.Settings.UnQuillLocation
        txtUnQuillOutput.Text = My.Settings.UnQuillOutputPath
        If My.Settings.AutomateUnQuill = True Then
            chkUnQuillAutomate.Checked = True
            UpdateQBoxes(True)
        Else
            chkUnQuillAutomate.Checked = False
            UpdateQBoxes(False)
        End If
    End Sub

    Private Sub chkAutomate_CheckedChanged(sender As Object, e As EventArgs) Handles chkInPawsAutomate.CheckedChanged
        If chkInPawsAutomate.Checked = True Then
            UpdateBoxes(True)
        Else
            UpdateBoxes(False)
        End If
    End Sub

    ''' <summary>
    ''' Disabled boxes keep their text, and btnClose_Click still saves any non-empty value from
    ''' them.
    ''' </summary>
    Public Sub UpdateBoxes(ByVal boolStatus As Boolean)
        txtInPawsPath.Enabled = boolStatus
        txtInPawsOutput.Enabled = boolStatus
        txtzvalue.Enabled = boolStatus
    End Sub

    Public Sub UpdateQBoxes(ByVal boolStatus As Boolean)
        txtUnQuillPath.Enabled = boolStatus
        txtUnQuillOutput.Enabled = boolStatus
    End Sub

    Private Sub btnSelectUnQuill_Click(sender As Object, e As EventArgs) Handles btnSelectUnQuill.Click
        Dim iFileDialog As OpenFileDialog = New OpenFileDialog
        iFileDialog.Filter = "UnQuill (*.exe)|*.exe"
        iFileDialog.RestoreDirectory = True
        If iFileDialog.ShowDialog() = DialogResult.OK Then
            txtUnQuillPath.Text = iFileDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' Keeps the UnQuill boxes' enabled state in step with the checkbox as the user toggles it.
    ''' </summary>
    Private Sub chkUnQuillAutomate_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnQuillAutomate.CheckedChanged
        If chkUnQuillAutomate.Checked = True Then
            UpdateQBoxes(True)
        Else
            UpdateQBoxes(False)
        End If
    End Sub
End Class
