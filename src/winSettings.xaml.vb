' Lets the user view and edit stored settings: on load it copies the clsSettings values into the
' controls, and OK writes them back before closing with DialogResult True, while Cancel closes
' with False. Each browse button opens a folder picker that starts at the folder in its text box.
' A confirmed choice replaces that text. Another button opens a further settings window as a modal
' child. Every handler reports exceptions through clsError.ShowError instead of letting them
' escape.
Imports System.Windows
Imports GsyDialogs

Public Class winSettings
    Private Sub btnBackupPath_Click(sender As Object,
                           e As RoutedEventArgs) _
                    Handles btnBackupPath.Click
        Try
            Dim objFolderBrowserDialog As New FolderDialog
            With objFolderBrowserDialog
                .InitialFolder = txtBackupPath.Text
                .AllowCreate = True
                .Description = "Select directory for backup"
                'Display the dialog
                If .ShowDialog() Then
                    'If the result of the display is OK, get the selected path
                    txtBackupPath.Text = .SelectedFolder & "\"
                End If
            End With
            objFolderBrowserDialog = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnCancel_Click(sender As Object,
                       e As RoutedEventArgs) _
                Handles btnCancel.Click
        DialogResult = False
    End Sub
    Private Sub btnExportPath_Click(sender As Object,
                           e As RoutedEventArgs) _
                    Handles btnExportPath.Click
        Try
            Dim objFolderBrowserDialog As New FolderDialog
            With objFolderBrowserDialog
                .InitialFolder = txtExportPath.Text
                .AllowCreate = True
                .Description = "Select directory for XML export"
                'Display the dialog
                If .ShowDialog() Then
                    'If the result of the display is OK, get the selected path
                    txtExportPath.Text = .SelectedFolder & "\"
                End If
            End With
            objFolderBrowserDialog = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnOK_Click(sender As Object,
                            e As RoutedEventArgs) _
                    Handles btnOK.Click
        Try
            clsSettings.BackupPath = txtBackupPath.Text
            clsSettings.ExportPath = txtExportPath.Text
            ' Advanced is kept as text: CStr turns the Boolean into "True" or "False", which CBool
            ' turns back on load.
            clsSettings.Advanced = CStr(chkAdvanced.IsChecked.Value)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        ' This runs even if saving threw, so the dialog still closes as accepted once the error is
        ' shown.
        DialogResult = True
    End Sub

    Private Sub winSettings_Loaded(sender As Object,
                                   e As RoutedEventArgs) _
                            Handles MyBase.Loaded
        Try
            txtBackupPath.Text = clsSettings.BackupPath
            txtExportPath.Text = clsSettings.ExportPath
            ' A stored value CBool cannot convert throws here, and the error is reported after
            ' both paths are filled.
            chkAdvanced.IsChecked = CBool(clsSettings.Advanced)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnJolie_Click(sender As Object,
                               e As RoutedEventArgs) _
                        Handles btnJolie.Click
        Try
            Dim w As New winJolieSettings
            ' With Owner set, the child window stays tied to this dialog, and ShowDialog blocks
            ' until it closes.
            w.Owner = Me
            w.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
