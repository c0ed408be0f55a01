Imports AutoIt

''' <summary>
''' Start = True starts DVD Profiler when it is not running and waits for its main window; False
''' closes it.
''' </summary>
Public Class clsRunProfiler

  ' Seconds to wait for DVD Profiler's main window to open or close.
  Private Const cWaitSeconds As Integer = 60
  Private m_Start As Boolean

  Public Sub New(ByVal Start As Boolean)
    m_Start = Start
  End Sub

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Failure

    Try
      If m_Start Then
        If AutoItX.WinExists(clsProfiler.cWindowTitle) = 0 Then
          clsLogger.Log("Starting DVD Profiler")
          Process.Start(clsProfiler.ProgramPath)
          If AutoItX.WinWait(clsProfiler.cWindowTitle, "", cWaitSeconds) <> 0 Then
            RetVal = clsCommon.eReturnCode.Success
          Else
            clsLogger.Log("DVD Profiler did not start.")
          End If
        Else
          RetVal = clsCommon.eReturnCode.Success
        End If
      Else
        clsLogger.Log("Exiting DVD Profiler")
        AutoItX.WinClose(clsProfiler.cWindowTitle)
        If AutoItX.WinWaitClose(clsProfiler.cWindowTitle, "", cWaitSeconds) <> 0 Then
          RetVal = clsCommon.eReturnCode.Success
        Else
          clsLogger.Log("DVD Profiler did not close.")
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

End Class
