Imports System.IO
Imports AutoIt

' The tests share DVD Profiler's stand-in, the settings and the log, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module modHelpers
  Public Const cPort As Integer = 47312
  Public ReadOnly TestFolder As String = Path.Combine(Path.GetTempPath, "CybeTo.Tests." & Process.GetCurrentProcess.Id) & Path.DirectorySeparatorChar
  ' Whether the last RunTask's command file went to DVD Profiler through HTTPJolie.
  Public RanThroughJolie As Boolean
  Public ReadOnly Recorded As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Commands.txt")

  ''' <summary>
  ''' Settings, data folder and log as MainWindow sets them at start, all in a folder of the test's.
  ''' </summary>
  Public Sub InitTest()
    Directory.CreateDirectory(TestFolder)
    clsCommon.DataPath = TestFolder
    clsLogger.InitLog(TestFolder)
    clsSettings.BackupPath = TestFolder
    clsSettings.ExportPath = TestFolder
    clsSettings.Advanced = "False"
    clsSettings.IPAddress = "127.0.0.1"
    clsSettings.PortNum = cPort
    clsSettings.UseHttpJolie = False
    clsCommon.HTTPJolieAvailable = False
  End Sub

  Public Function LogText() As String
    Return File.ReadAllText(Path.Combine(TestFolder, "CybeTo.log"))
  End Function

  Public Function LastRecorded() As String
    Return File.ReadAllLines(Recorded).Last
  End Function

  ''' <summary>
  ''' DVD Profiler's stand-in up, serving HTTPJolie at cPort.
  ''' </summary>
  Public Sub StandInUp()
    If AutoItX.WinExists(clsProfiler.cWindowTitle) = 0 Then
      Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DVDPro.exe"), "/port=" & cPort)
      AutoItX.WinWait(clsProfiler.cWindowTitle, "", 30)
    End If
  End Sub

  Public Sub StandInDown()
    AutoItX.WinClose(clsProfiler.cWindowTitle)
    AutoItX.WinWaitClose(clsProfiler.cWindowTitle, "", 30)
  End Sub

  ''' <summary>
  ''' The user turned HTTPJolie on, and the ping at start found it.
  ''' </summary>
  Public Sub UseJolie()
    clsSettings.UseHttpJolie = True
    Xunit.Assert.True(clsJolie.Ping)
  End Sub

  ''' <summary>
  ''' Runs one task as an event runs it, then waits until DVD Profiler has run the command file
  ''' that the task handed on.
  ''' </summary>
  Public Function RunTask(ByVal TaskType As clsCommon.eTaskType, ByVal TaskData As String, Optional ByVal BackupOptions As String = Nothing) As clsCommon.eReturnCode
    Dim Done As New Threading.ManualResetEventSlim
    Dim Direct As clsProfiler.CommandFileExecutingEventHandler = Sub(Running) If Not Running Then Done.Set()
    Dim Jolie As clsJolie.CommandFileExecutingEventHandler = Sub(Running)
                                                               RanThroughJolie = True
                                                               If Not Running Then Done.Set()
                                                             End Sub
    RanThroughJolie = False
    AddHandler clsProfiler.CommandFileExecuting, Direct
    AddHandler clsJolie.CommandFileExecuting, Jolie
    Try
      Dim Task As New clsTask With {.TaskType = TaskType, .TaskData = TaskData, .BackupOptions = BackupOptions}
      Dim Result As clsCommon.eReturnCode = Task.Run
      Done.Wait(30000)
      Return Result
    Finally
      RemoveHandler clsProfiler.CommandFileExecuting, Direct
      RemoveHandler clsJolie.CommandFileExecuting, Jolie
    End Try
  End Function
End Module
