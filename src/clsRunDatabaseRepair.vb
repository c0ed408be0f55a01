''' <summary>
''' Starts DVD Profiler when needed, logs the step, then hands it RepairDatabase as a one-line
''' command file; Success means only that no exception was raised here.
''' </summary>
Public Class clsRunDatabaseRepair

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Success

    Try
      Dim p As New clsRunProfiler(True)
      p.Run("")

      clsLogger.Log("Repairing database")

      clsProfiler.RunCustom("RepairDatabase")
    Catch ex As Exception
      RetVal = clsCommon.eReturnCode.Failure
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

End Class
