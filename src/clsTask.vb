''' <summary>
''' Describes one unit of work and runs it by mapping TaskType to a runner class. The runner is held
''' as Object, so its Run is resolved at runtime. Backup runners receive TaskData and BackupOptions,
''' and every other runner receives TaskData only. ExitProfiler builds clsRunProfiler with False,
''' while the other runners build it with True internally. An Undefined type, or a value matching no
''' case, leaves the runner Nothing, which logs an error and returns Failure. Exceptions go to the
''' error dialog. ID is a read-only Guid created per instance.
''' </summary>
Public Class clsTask

#Region "Constructors"
  Public Sub New()
  End Sub
#End Region

#Region "Properties"
  Public Property TaskType() As clsCommon.eTaskType = clsCommon.eTaskType.CommandFile

  Public Property TaskData() As String

  Public Property BackupOptions() As String

  Public Property TaskDescription() As String

  Public ReadOnly Property ID() As Guid = System.Guid.NewGuid
#End Region

#Region "Methods"
  Public Function Run() As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode

    Try
      Dim Task As Object = Nothing

      Select Case Me.TaskType
        Case clsCommon.eTaskType.Backup
          Task = New clsRunBackup
        Case clsCommon.eTaskType.CommandFile
          Task = New clsRunCommandFile
        Case clsCommon.eTaskType.Custom
          Task = New clsRunCustom
        Case clsCommon.eTaskType.Executable
          Task = New clsRunExecutable
        Case clsCommon.eTaskType.Export
          Task = New clsRunExport
        Case clsCommon.eTaskType.Upload
          Task = New clsRunUpload
        Case clsCommon.eTaskType.Sleep
          Task = New clsRunSleep
        Case clsCommon.eTaskType.ExitProfiler
          Task = New clsRunProfiler(False)
        Case clsCommon.eTaskType.Repair
          Task = New clsRunDatabaseRepair
        Case clsCommon.eTaskType.Undefined
          Task = Nothing
      End Select

      If Task Is Nothing Then
        clsLogger.Log("ERROR: TaskType undefined!")
        RetVal = clsCommon.eReturnCode.Failure
      Else
        If TypeOf Task Is clsRunBackup Then
          RetVal = Task.Run(Me.TaskData, Me.BackupOptions)
        Else
          RetVal = Task.Run(Me.TaskData)
        End If
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Return RetVal
  End Function
#End Region

End Class
