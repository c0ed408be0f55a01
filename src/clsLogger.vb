''' <summary>
''' Writes each step to the log file in the folder InitLog was given, one dated line per call.
''' </summary>
Public Class clsLogger
    Private Const cLogFileName As String = "CybeTo.log"
    Private Shared m_LogFile As String
    ' Tasks log from the timers' and HTTPJolie's threads too, so writes take turns.
    Private Shared ReadOnly m_Lock As New Object

    Public Shared Sub InitLog(ByVal Folder As String)
        Try
            IO.Directory.CreateDirectory(Folder)
            m_LogFile = IO.Path.Combine(Folder, cLogFileName)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub Log(ByVal Text As String)
        Try
            SyncLock m_Lock
                IO.File.AppendAllText(m_LogFile, String.Format("{0} {1}  {2}{3}", Now.ToShortDateString, Now.ToLongTimeString, Text, vbNewLine))
            End SyncLock
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the log file with the system's default program.
    ''' </summary>
    Public Shared Sub ShowLog()
        Process.Start(m_LogFile)
    End Sub

    ''' <summary>
    ''' Opens the log file's folder with the system's default program.
    ''' </summary>
    Public Shared Sub OpenLogFolder()
        Process.Start(IO.Path.GetDirectoryName(m_LogFile))
    End Sub
End Class
