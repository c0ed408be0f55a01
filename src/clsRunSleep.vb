''' <summary>
''' Pauses the calling thread for TaskData seconds, so "5" gives 5000 milliseconds. Non-numeric text
''' makes CInt throw, which is reported as Failure with an error dialog.
''' </summary>
Public Class clsRunSleep

  Public Sub New()
  End Sub

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Success

    Try
      clsLogger.Log(String.Format("Sleeping {0} seconds", TaskData))
      System.Threading.Thread.Sleep(CInt(TaskData) * 1000)
    Catch ex As Exception
      RetVal = clsCommon.eReturnCode.Failure
      clsError.ShowError(ex)
    End Try

    Return RetVal

  End Function

End Class
