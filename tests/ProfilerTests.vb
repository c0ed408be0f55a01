Imports System.IO
Imports AutoIt
Imports Xunit

''' <summary>
''' Each task that drives DVD Profiler, run as an event runs it, against DVD Profiler's stand-in.
''' </summary>
Public Class ProfilerTests

  ''' <summary>
  ''' xUnit runs this before each test, so each starts from InitTest and StandInUp.
  ''' </summary>
  Public Sub New()
    InitTest()
    StandInUp()
  End Sub

  ''' <summary>
  ''' A fresh file name per call keeps tests from reading each other's command files.
  ''' </summary>
  Private Shared Function CommandFile(ByVal Command As String) As String
    Dim FileName As String = Path.Combine(TestFolder, "Commands " & Guid.NewGuid.ToString & ".txt")
    File.WriteAllText(FileName, Command & vbNewLine)
    Return FileName
  End Function

  ''' <summary>
  ''' Run once by starting DVD Profiler with the file and once through HTTPJolie; RanThroughJolie
  ''' must match the path asked for.
  ''' </summary>
  <Theory>
  <InlineData(False)>
  <InlineData(True)>
  Public Sub CommandFileIsRunByDVDProfiler(ByVal ThroughJolie As Boolean)
    If ThroughJolie Then UseJolie()
    ' The GUID makes the command unique, so matching the last recorded command proves this run and
    ' not an earlier one.
    Dim Command As String = "SelectProfile " & Guid.NewGuid.ToString
    Assert.Equal(clsCommon.eReturnCode.Success, RunTask(clsCommon.eTaskType.CommandFile, CommandFile(Command)))
    Assert.Equal(ThroughJolie, RanThroughJolie)
    Assert.Equal(Command, LastRecorded)
  End Sub

  <Theory>
  <InlineData(False)>
  <InlineData(True)>
  Public Sub BackupIsWrittenWithTheDateInItsName(ByVal ThroughJolie As Boolean)
    If ThroughJolie Then UseJolie()
    Dim Name As String = Guid.NewGuid.ToString & " {Date}.dbk"
    ' {Date} becomes today's short date with each slash turned into a dash, since a slash cannot
    ' stand in a file name.
    Dim Expected As String = TestFolder & Name.Replace("{Date}", Now.ToShortDateString.Replace("/", "-"))
    Assert.Equal(clsCommon.eReturnCode.Success, RunTask(clsCommon.eTaskType.Backup, Name, " RenameExisting"))
    Assert.Equal(ThroughJolie, RanThroughJolie)
    Assert.True(File.Exists(Expected))
    Assert.StartsWith(String.Format("BackupAll ""{0}""", Expected), LastRecorded)
    Assert.EndsWith("RenameExisting", LastRecorded)
    Assert.Contains(String.Format("Backup to {0} took", Path.GetFileName(Expected)), LogText)
  End Sub

  <Fact>
  Public Sub UploadOpensTheSyncWindowAndLogsItsTime()
    ' Upload needs no task data; besides the recorded command, the log must hold its timing line.
    Assert.Equal(clsCommon.eReturnCode.Success, RunTask(clsCommon.eTaskType.Upload, String.Empty))
    Assert.Equal("DVDProfilerOnlineSync Upload", LastRecorded)
    Assert.Contains("Upload took", LogText)
  End Sub

  <Fact>
  Public Sub CustomCommandIsRunByDVDProfiler()
    Dim Command As String = "SelectProfile " & Guid.NewGuid.ToString
    Assert.Equal(clsCommon.eReturnCode.Success, RunTask(clsCommon.eTaskType.Custom, Command))
    Assert.Equal(Command, LastRecorded)
  End Sub

  <Fact>
  Public Sub ExportWritesTheChosenCategory()
    ' Deleting first means the file found afterwards was written by this run.
    File.Delete(TestFolder & "Wish List.xml")
    Assert.Equal(clsCommon.eReturnCode.Success, RunTask(clsCommon.eTaskType.Export, "Wish List"))
    ' "Wish List" has no parentheses for clsRunExport to trim, and only one DVD of that category
    ' may appear in the file.
    Dim Titles = XDocument.Load(TestFolder & "Wish List.xml").Root.Elements("DVD").Select(Function(DVD) DVD.@Title)
    Assert.Equal({"The Fourth Film"}, Titles)
  End Sub

  <Fact>
  Public Sub RepairIsRunByDVDProfiler()
    ' clsRunDatabaseRepair never reads its task data, so Nothing will do here.
    Assert.Equal(clsCommon.eReturnCode.Success, RunTask(clsCommon.eTaskType.Repair, Nothing))
    Assert.Equal("RepairDatabase", LastRecorded)
  End Sub

  <Fact>
  Public Sub ExitClosesDVDProfiler()
    Assert.Equal(clsCommon.eReturnCode.Success, New clsTask With {.TaskType = clsCommon.eTaskType.ExitProfiler}.Run)
    Assert.Equal(0, AutoItX.WinExists(clsProfiler.cWindowTitle))
  End Sub

  <Fact>
  Public Sub StartStepStartsDVDProfilerWhenItIsNotRunning()
    ' With DVD Profiler down first, Run must take its starting path, the only one that logs
    ' "Starting DVD Profiler".
    StandInDown()
    Assert.Equal(clsCommon.eReturnCode.Success, New clsRunProfiler(True).Run(""))
    Assert.Equal(1, AutoItX.WinExists(clsProfiler.cWindowTitle))
    Assert.Contains("Starting DVD Profiler", LogText)
    ' Started so, it serves no HTTPJolie; the next test starts one that does.
    StandInDown()
  End Sub

  <Fact>
  Public Sub PingFindsHTTPJolieOnlyWhenItListens()
    Assert.True(clsJolie.Ping)
    Assert.True(clsCommon.HTTPJolieAvailable)
    ' The ping fails at the next port up, and HTTPJolieAvailable follows it to False.
    clsSettings.PortNum = cPort + 1
    Assert.False(clsJolie.Ping)
    Assert.False(clsCommon.HTTPJolieAvailable)
    ' One that takes the command and closes without an answer has timed out.
    Dim Silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, cPort + 1)
    Silent.Start()
    ' This listener reads the request and closes the connection without writing a reply.
    Silent.BeginAcceptTcpClient(Sub(Accepted)
                                  Using Client As Net.Sockets.TcpClient = Silent.EndAcceptTcpClient(Accepted)
                                    Client.GetStream.Read(New Byte(1023) {}, 0, 1024)
                                  End Using
                                End Sub, Nothing)
    Try
      Assert.False(clsJolie.Ping)
      Assert.Contains("HTTPJolie response timed out", LogText)
    Finally
      ' Stopping in Finally frees the port even when an assertion fails.
      Silent.Stop()
    End Try
  End Sub

  <Fact>
  Public Sub JolieRunOfAMissingCommandFileLogsItsError()
    UseJolie()
    Dim Missing As String = Path.Combine(TestFolder, "missing.txt")
    ' The return code is left unchecked; only the error text HTTPJolie sent back must reach the
    ' log.
    RunTask(clsCommon.eTaskType.CommandFile, Missing)
    Assert.Contains(String.Format("Command file {0} not found", Missing), LogText)
  End Sub

End Class
