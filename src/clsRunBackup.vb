' Runs a backup task. It prepares the profiler through clsRunProfiler, builds one BackupAll
' command from the backup path, the target name and the options, and issues it through
' clsProfiler.RunCommandFile. Handlers on both the clsJolie and clsProfiler CommandFileExecuting
' events stay attached until a not-running notification arrives; that notification logs the
' elapsed time from the start time and name kept in fields. Those fields are shared between Run
' and the handler, so each run overwrites them.
Imports AutoIt

Public Class clsRunBackup

#Region "Class Level Declarations"
  Private m_ReturnCode As clsCommon.eReturnCode
  Private m_StartTime As DateTime
  Private m_BackupName As String
#End Region

#Region "Methods"
  Function Run(ByVal TaskData As String, ByVal BackupOptions As String) As clsCommon.eReturnCode
    m_ReturnCode = clsCommon.eReturnCode.Failure

    Try
      ' The handlers are attached for this run and detached in CommandFileExecuting once it
      ' reports the profiler is no longer running, or in the Catch below when the run fails.
      AddHandler clsJolie.CommandFileExecuting, AddressOf CommandFileExecuting
      AddHandler clsProfiler.CommandFileExecuting, AddressOf CommandFileExecuting

      Dim profiler As New clsRunProfiler(True)
      profiler.Run("")

      m_StartTime = Now
      m_BackupName = TaskData

      If clsSettings.UseHttpJolie Then clsProfiler.BringWindowToFront()

      ' "{Date}" becomes the short date with slashes turned into hyphens so the name stays usable
      ' as a file name; the hyphen replacement also hits any slash already in TaskData.
      If m_BackupName.Contains("{Date}") Then m_BackupName = TaskData.Replace("{Date}", Now.ToShortDateString).Replace("/", "-")
      clsLogger.Log(String.Format("Running backup to {0}", m_BackupName))

      Dim profilerCommands As New List(Of String)

      ' The path and name are joined with no separator added, so BackupPath must carry its own
      ' trailing separator.
      profilerCommands.Add(String.Format("BackupAll ""{0}{1}"" {2}", clsSettings.BackupPath, m_BackupName, BackupOptions))

      clsProfiler.RunCommandFile(profilerCommands)

      AutoItX.Sleep(1000)

      ' Success is set after the command is issued and a one-second pause, without waiting for the
      ' not-running notification.
      m_ReturnCode = clsCommon.eReturnCode.Success
    Catch ex As Exception
      RemoveHandler clsJolie.CommandFileExecuting, AddressOf CommandFileExecuting
      RemoveHandler clsProfiler.CommandFileExecuting, AddressOf CommandFileExecuting
      clsError.ShowError(ex)
    End Try

    Return m_ReturnCode
  End Function

#End Region

#Region "Event Handlers"
  Private Sub CommandFileExecuting(ByVal Running As Boolean)
    Try
      If Running = False Then
        RemoveHandler clsJolie.CommandFileExecuting, AddressOf CommandFileExecuting
        RemoveHandler clsProfiler.CommandFileExecuting, AddressOf CommandFileExecuting

        Dim TimeSpan As TimeSpan = Now - m_StartTime
        clsLogger.Log(String.Format("Backup to {0} took {1}.", m_BackupName, clsCommon.FormatElapsed(TimeSpan)))
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub
#End Region

End Class
