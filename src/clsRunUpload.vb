' Starts an online sync upload by sending one command through clsProfiler, then uses AutoIt to
' watch the sync window. Success means the window appeared within 20 seconds and later closed; the
' elapsed time is then logged.
Imports AutoIt

Public Class clsRunUpload

  Public Sub New()
  End Sub

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Failure

    Dim p As New clsRunProfiler(True)
    p.Run("")

    Try
      clsLogger.Log("Running upload")

      clsProfiler.BringWindowToFront()

      Dim StartTime As DateTime = Now

      Dim ProfilerCommands As New List(Of String)

      ProfilerCommands.Add("DVDProfilerOnlineSync Upload")

      clsProfiler.RunCommandFile(ProfilerCommands)

      ' WinWait returns 0 when the 20-second timeout passes without the window appearing.
      Dim WindowStatus As Integer = AutoItX.WinWait("Synchronize with DVD Profiler Online", "", 20)

      If WindowStatus <> 0 Then
        ' A timeout of 0 makes WinWaitClose wait without limit, so this blocks until the sync
        ' window closes.
        AutoItX.WinWaitClose("Synchronize with DVD Profiler Online", "", 0)
        Dim ts As TimeSpan = Now - StartTime
        clsLogger.Log(String.Format("Upload took {0}", clsCommon.FormatElapsed(ts)))
        RetVal = clsCommon.eReturnCode.Success
      Else
        RetVal = clsCommon.eReturnCode.Failure
        clsLogger.Log("Upload seems to have failed.")
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function
End Class
