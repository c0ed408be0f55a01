' Prepares the profiler with clsRunProfiler(True) and logs the command file's name without folder
' or extension. It then passes the full path to clsProfiler.RunCommandFile. Any exception yields
' Failure and an error dialog.
Imports System.IO

Public Class clsRunCommandFile

  Public Sub New()
  End Sub

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Success

    Try
      Dim p As New clsRunProfiler(True)
      p.Run("")

      Dim CommandFile As String = Path.GetFileNameWithoutExtension(TaskData)
      clsLogger.Log(String.Format("Running command file {0}", CommandFile))

      clsProfiler.RunCommandFile(TaskData)
    Catch ex As Exception
      RetVal = clsCommon.eReturnCode.Failure
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

End Class
