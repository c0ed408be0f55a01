''' <summary>
''' Prepares the profiler with clsRunProfiler(True) and passes TaskData unchanged to
''' clsProfiler.RunCustom. An exception yields Failure and an error dialog.
''' </summary>
Public Class clsRunCustom

  Public Sub New()
  End Sub

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Success

    Try
      Dim p As New clsRunProfiler(True)
      p.Run("")

      clsLogger.Log("Running custom")

      clsProfiler.RunCustom(TaskData)
    Catch ex As Exception
      RetVal = clsCommon.eReturnCode.Failure
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

End Class
