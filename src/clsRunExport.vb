''' <summary>
''' Exports the category chosen in winTaskEdit as XML into the export path, as Category.xml with
''' any parentheses left out of the file name.
''' </summary>
Public Class clsRunExport

  Function Run(TaskData As String) As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Success

    Try
      Dim p As New clsRunProfiler(True)
      p.Run("")

      clsLogger.Log(String.Format("Exporting category {0}", TaskData))

      Dim ExportFile As String = String.Format("{0}{1}.xml", clsSettings.ExportPath, TaskData.Trim("("c, ")"c))
      clsProfiler.RunCustom(String.Format("ExportCollectionXML ""{0}"" {1}", ExportFile, TaskData))
    Catch ex As Exception
      RetVal = clsCommon.eReturnCode.Failure
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

End Class
