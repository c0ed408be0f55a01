''' <summary>
''' Launches the executable named in TaskData, optionally followed by "|" and arguments. Only the
''' first "|" splits, so "tool.exe|-a|b" passes "-a|b" as the arguments. A missing file returns
''' Failure without logging. Success means the process started, not that it finished.
''' </summary>
Public Class clsRunExecutable

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Failure

    Try
      Dim delimiter As Char() = {"|"c}
      Dim s As String() = TaskData.Split(delimiter, 2)

      If IO.File.Exists(s(0)) Then
        clsLogger.Log(String.Format("Running {0}", s(0)))

        If s.Count = 1 Then
          Process.Start(s(0))?.Dispose()
        Else
          Using Proc As New Process
            Proc.StartInfo.FileName = s(0)
            Proc.StartInfo.Arguments = s(1)
            Proc.Start()
          End Using
        End If
        RetVal = clsCommon.eReturnCode.Success
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

End Class
