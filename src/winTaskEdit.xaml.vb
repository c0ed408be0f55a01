' The window edits one clsTask. On load it fills the export category list, checks the radio button
' for the task's type and copies TaskData into that type's input. Checking a radio button sets
' TaskType and shows only that type's group box. OK packs the inputs back into one TaskData string
' per type and closes with DialogResult True, while Cancel closes with False. Backup tasks also
' carry a separate BackupOptions string that is built from and restored to the checkboxes in
' wrpOptions.
Imports Microsoft.Win32

Public Class winTaskEdit

  ''' <summary>
  ''' The caller reads this after the dialog closes to get the edited type, data, description and
  ''' backup options.
  ''' </summary>
  Public Task As clsTask
  Private taskData As String

  Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      Task = New clsTask
  End Sub

  ''' <summary>
  ''' The passed task supplies the initial values that winTaskEdit_Loaded shows in the controls.
  ''' </summary>
  Public Sub New(ByVal Task As clsTask)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.Task = Task
  End Sub

  Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

    Me.DialogResult = False
  End Sub

  Private Sub btnCommandFile_Click(sender As Object, e As RoutedEventArgs) Handles btnCommandFile.Click

    Try
      Dim ofd = New OpenFileDialog
      ofd.Filter = "Text files|*.txt|All files|*.*"
      ofd.FilterIndex = 0
      ofd.Title = "Select DVD Profiler command file to run"

      ' ShowDialog returns a nullable Boolean, so the text changes only when the user confirms a
      ' file and stays as it was on cancel.
      If ofd.ShowDialog = True Then txtCommandFile.Text = ofd.FileName
      ofd = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub btnExecutable_Click(sender As Object, e As RoutedEventArgs) Handles btnExecutable.Click

    Try
      Dim ofd = New OpenFileDialog
      ofd.Filter = "Exe files|*.exe"
      ofd.FilterIndex = 0
      ofd.Title = "Select executable to run"

      If ofd.ShowDialog = True Then txtExecutable.Text = ofd.FileName
      ofd = Nothing

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click

    Try
      Select Case Task.TaskType
        Case clsCommon.eTaskType.CommandFile
          taskData = txtCommandFile.Text
        Case clsCommon.eTaskType.Upload
          taskData = String.Empty
        Case clsCommon.eTaskType.Backup
            taskData = txtBackupFile.Text
            Task.BackupOptions = GetBackupOptions()
        Case clsCommon.eTaskType.Executable
          taskData = txtExecutable.Text
          ' The path and options are joined by "|". For example "run.exe" with options "-q" gives
          ' "run.exe|-q". Blank options store just the path, so the split on load yields one
          ' value.
          If txtCommandOptions.Text.Trim <> String.Empty Then taskData &= "|" & txtCommandOptions.Text
        Case clsCommon.eTaskType.Custom
          taskData = txtCustom.Text
        Case clsCommon.eTaskType.Export
          taskData = cboExportCategory.Text
        Case clsCommon.eTaskType.ExitProfiler
          taskData = String.Empty
        Case clsCommon.eTaskType.Sleep
          taskData = intSleep.Value.ToString
        Case clsCommon.eTaskType.Repair
          ' Repair stores Nothing, whereas Upload and ExitProfiler store an empty string.
          taskData = Nothing
      End Select
      ' Set task data
      Task.TaskData = taskData

      ' Set description
      Task.TaskDescription = txtTaskDesc.Text
      ' For exports the typed description is replaced. For example, choosing "Owned" gives "Export
      ' category Owned".
      If Task.TaskType = clsCommon.eTaskType.Export Then Task.TaskDescription = String.Format("Export category {0}", cboExportCategory.Text)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    ' This runs after the Try block, so the window closes with True even when an exception was
    ' caught and shown.
    Me.DialogResult = True
  End Sub

  Private Sub RadioButton_Checked(ByVal sender As Object, e As RoutedEventArgs) Handles rboCommandFile.Checked, rboUpload.Checked, rboBackup.Checked, rboExecutable.Checked, rboCustom.Checked, rboExport.Checked, rboExitProfiler.Checked, rboSleep.Checked, rboRepair.Checked

    Try
      Dim rbo = CType(sender, RadioButton)
      ' Each radio button's Tag holds its eTaskType value, so the type is set without mapping by
      ' name.
      Task.TaskType = CType(rbo.Tag, clsCommon.eTaskType)

      ' Every group box is collapsed first so that at most one is visible. Upload, Export,
      ' ExitProfiler and Repair leave all of them hidden.
      gbxBackup.Visibility = Visibility.Collapsed
      gbxCommandFile.Visibility = Visibility.Collapsed
      gbxCustom.Visibility = Visibility.Collapsed
      gbxExecutable.Visibility = Visibility.Collapsed
      gbxSleep.Visibility = Visibility.Collapsed

      Select Case rbo.Name
          Case rboBackup.Name
              gbxBackup.Visibility = Visibility.Visible
          Case rboCommandFile.Name
              gbxCommandFile.Visibility = Visibility.Visible
          Case rboCustom.Name
              gbxCustom.Visibility = Visibility.Visible
          Case rboExecutable.Name
              gbxExecutable.Visibility = Visibility.Visible
          Case rboSleep.Name
              gbxSleep.Visibility = Visibility.Visible
      End Select

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub winTaskEdit_Loaded(ByVal sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

    Try
      Dim cboItems = cboExportCategory.Items
      cboItems.Add("All")
      cboItems.Add("Owned")
      cboItems.Add("Ordered")
      cboItems.Add("Wish List")

      If clsSettings.Advanced Then
        cboItems.Add("(Filtered)")
        cboItems.Add("(Flagged)")
        cboItems.Add("(Selected)")
      End If
      cboItems = Nothing

      cboExportCategory.SelectedIndex = 1
      txtTaskDesc.Text = Task.TaskDescription
      ' Setting IsChecked raises RadioButton_Checked, which sets TaskType and the group box
      ' visibility for the loaded task.
      Select Case Task.TaskType
        Case clsCommon.eTaskType.CommandFile
          rboCommandFile.IsChecked = True
          txtCommandFile.Text = Task.TaskData
        Case clsCommon.eTaskType.Upload
          rboUpload.IsChecked = True
        Case clsCommon.eTaskType.Backup
          rboBackup.IsChecked = True
          txtBackupFile.Text = Task.TaskData
          If Task.BackupOptions IsNot Nothing Then InitializeBackupCheckboxes(Task.BackupOptions)
        Case clsCommon.eTaskType.Executable
          Dim separators() As Char = {"|"c}
          ' Store resulting substrings in a new array.
          Dim values As String() = Task.TaskData.Split(separators, 2)

          rboExecutable.IsChecked = True
          txtExecutable.Text = values(0)
          If values.Count > 1 Then
            txtCommandOptions.Text = values(1)
          End If

        Case clsCommon.eTaskType.Custom
          rboCustom.IsChecked = True
          txtCustom.Text = Task.TaskData
        Case clsCommon.eTaskType.Export
          rboExport.IsChecked = True
          If Task.TaskData <> String.Empty Then cboExportCategory.Text = Task.TaskData
        Case clsCommon.eTaskType.ExitProfiler
          rboExitProfiler.IsChecked = True
        Case clsCommon.eTaskType.Sleep
          rboSleep.IsChecked = True
          ' CInt throws when TaskData is not numeric. The Catch below then shows the error.
          intSleep.Value = CInt(Task.TaskData)
        Case clsCommon.eTaskType.Repair
          rboRepair.IsChecked = True
      End Select

      ' Backup and export can't be chosen until their paths are set in clsSettings.
      If clsSettings.BackupPath = String.Empty Then rboBackup.IsEnabled = False
      If clsSettings.ExportPath = String.Empty Then rboExport.IsEnabled = False

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Function GetBackupOptions() As String

    Dim list As New List(Of String)
    ' Get the unchecked checkboxes
    Dim options As String
    ' Each child of wrpOptions is cast to CheckBox. The list records unchecked boxes by tag, and
    ' the untagged box adds "RenameExisting" when it is checked.
    For Each chk As CheckBox In wrpOptions.Children
      If Not chk.IsChecked Then list.Add(CStr(chk.Tag))
      If chk.Tag = String.Empty Then
        If chk.IsChecked Then list.Add("RenameExisting")
      End If
    Next
    options = String.Join(separator:=" ", list.ToArray)

    ' A space is prepended. For example, unchecked boxes tagged "A" and "B" give " A B".
    Return " " & options
  End Function

  Private Sub InitializeBackupCheckboxes(ByVal BackupOptions As String)
    ' Trim drops the leading space that GetBackupOptions adds. Each token then unchecks the first
    ' box whose Tag matches it.
    For Each BackupOption As String In BackupOptions.Trim.Split(" "c)
      For Each chk As CheckBox In wrpOptions.Children
        If chk.Tag = BackupOption Then
          chk.IsChecked = False
          Exit For
        End If
      Next
      ' "RenameExisting" is the token GetBackupOptions writes for the checked untagged box, and
      ' here it checks chkRename.
      If BackupOption = "RenameExisting" Then chkRename.IsChecked = True
    Next
  End Sub

End Class
