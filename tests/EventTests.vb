Imports System.IO
Imports Xunit

''' <summary>
''' Events as MainWindow keeps them: saved and loaded at start, sent by the scheduler, and run with
''' their tasks.
''' </summary>
Public Class EventTests

  ''' <summary>
  ''' xUnit makes a new instance per test, so InitTest runs before each one.
  ''' </summary>
  Public Sub New()
    InitTest()
  End Sub

  Private Shared Function NewTask(ByVal TaskType As clsCommon.eTaskType, ByVal TaskData As String) As clsTask
    Return New clsTask With {.TaskType = TaskType, .TaskData = TaskData, .TaskDescription = String.Empty}
  End Function

  ''' <summary>
  ''' Events run apart from the calls that queue them, so the file is polled every 100 ms for up to
  ''' 30 seconds before the assertion fails with its name.
  ''' </summary>
  Private Shared Sub WaitForFile(ByVal FileName As String)
    Dim Waited As New Stopwatch
    Waited.Start()
    Do Until File.Exists(FileName) OrElse Waited.ElapsedMilliseconds > 30000
      Threading.Thread.Sleep(100)
    Loop
    Assert.True(File.Exists(FileName), FileName & " was not written")
  End Sub

  <Fact>
  Public Sub SavedEventsAreLoadedBackWithTheirTasks()
    ' Every field is set off its default, so each assertion below passes only on a value
    ' LoadEvents read back.
    Dim Saved As New clsEvent With {.Enabled = False, .RepeatType = clsCommon.eRepeatType.Weekly, .RepeatOccurence = 2,
                                    .EventTime = Today.AddHours(14).AddMinutes(30), .NextEventDate = Today.AddDays(3), .EventName = "Nightly"}
    Saved.Tasks.Add(New clsTask With {.TaskType = clsCommon.eTaskType.Backup, .TaskData = "Nightly {Date}.dbk",
                                      .BackupOptions = " RenameExisting", .TaskDescription = "Back up"})
    ' A task whose type is the number 5 is not loaded back: the types asserted below are only
    ' Backup and Sleep, in saved order.
    Saved.Tasks.Add(NewTask(CType(5, clsCommon.eTaskType), "left out"))
    Saved.Tasks.Add(NewTask(clsCommon.eTaskType.Sleep, "5"))
    clsEventSaver.SaveEvents(New List(Of clsEvent) From {Saved})

    Dim Loaded As clsEvent = clsEventSaver.LoadEvents.Single
    Assert.Equal(Saved.ID, Loaded.ID)
    Assert.False(Loaded.Enabled)
    Assert.Equal(clsCommon.eRepeatType.Weekly, Loaded.RepeatType)
    Assert.Equal(2, Loaded.RepeatOccurence)
    Assert.Equal("14:30", Loaded.EventTime.ToString("HH:mm"))
    Assert.Equal(Today.AddDays(3), Loaded.NextEventDate)
    Assert.Equal("Nightly", Loaded.EventName)
    Assert.Equal(New clsCommon.eTaskType() {clsCommon.eTaskType.Backup, clsCommon.eTaskType.Sleep}, Loaded.Tasks.Select(Function(t) t.TaskType).ToArray)
    Assert.Equal("Nightly {Date}.dbk", Loaded.Tasks(0).TaskData)
    Assert.Equal(" RenameExisting", Loaded.Tasks(0).BackupOptions)
    Assert.Equal("Back up", Loaded.Tasks(0).TaskDescription)
    Assert.Equal("5", Loaded.Tasks(1).TaskData)
  End Sub

  <Fact>
  Public Sub DueEventIsSentToTheExecutorOnceThatDay()
    ' The scheduler looks every 5 seconds, so the due minute must last until it has looked.
    If Now.Second > 45 Then Threading.Thread.Sleep((61 - Now.Second) * 1000)
    ' A new file for each run; touch creates it only when Due's task runs, the program being the
    ' text before the bar.
    Dim Marker As String = TestFolder & Guid.NewGuid.ToString
    Dim Due As New clsEvent With {.EventTime = Now, .NextEventDate = Today}
    Due.Tasks.Add(NewTask(clsCommon.eTaskType.Executable, "/usr/bin/touch|" & Marker))
    ' Each of the other three differs from Due in one way: another date, another minute, or
    ' already run today.
    Dim OtherDay As New clsEvent With {.EventTime = Now, .NextEventDate = Today.AddDays(1)}
    ' Moving toward the middle of the hour keeps the hour the same: at 10:29 this gives 10:30, at
    ' 10:30 it gives 10:29.
    Dim OtherMinute As New clsEvent With {.EventTime = Now.AddMinutes(If(Now.Minute < 30, 1, -1)), .NextEventDate = Today}
    Dim RunToday As New clsEvent With {.EventTime = Now, .NextEventDate = Today, .LastDateRun = Today}
    Dim Events As clsEvent() = {Due, OtherDay, OtherMinute, RunToday}
    Dim Sent As New Concurrent.ConcurrentQueue(Of clsEvent)
    ' The handler is held in a variable so RemoveHandler can take away the same delegate that
    ' AddHandler attached.
    Dim Handler As clsScheduler.SentToExecutorEventHandler = Sub(evnt) Sent.Enqueue(evnt)
    AddHandler clsScheduler.SentToExecutor, Handler
    Try
      For Each evnt As clsEvent In Events
        clsScheduler.AddEvent(evnt)
      Next
      WaitForFile(Marker)
      Assert.Same(Due, Sent.Single)
      Assert.Equal(Today, Due.LastDateRun)
    Finally
      RemoveHandler clsScheduler.SentToExecutor, Handler
      For Each evnt As clsEvent In Events
        clsScheduler.RemoveEvent(evnt.ID)
      Next
    End Try
  End Sub

  <Fact>
  Public Sub ExecutorGoesOnAfterAnEventWhoseTaskFails()
    Dim Marker As String = TestFolder & Guid.NewGuid.ToString
    Dim Failing As New clsEvent
    ' A Sleep task with text for its seconds; the test passes only when the event after it still
    ' runs.
    Failing.Tasks.Add(NewTask(clsCommon.eTaskType.Sleep, "not a number"))
    Dim Following As New clsEvent
    Following.Tasks.Add(NewTask(clsCommon.eTaskType.Executable, "/usr/bin/touch|" & Marker))
    clsExecutor.AddEvent(Failing)
    clsExecutor.AddEvent(Following)
    WaitForFile(Marker)
  End Sub

  <Fact>
  Public Sub RunningAnEventRunsItsTasksInOrder()
    Dim Marker As String = TestFolder & Guid.NewGuid.ToString
    Dim Missing As String = TestFolder & "missing.exe"
    Dim evnt As New clsEvent
    evnt.Tasks.Add(NewTask(clsCommon.eTaskType.Sleep, "1"))
    evnt.Tasks.Add(NewTask(clsCommon.eTaskType.Executable, Missing & "|-x"))
    evnt.Tasks.Add(NewTask(clsCommon.eTaskType.Executable, "/usr/bin/touch|" & Marker))
    ' Only log text written after this point is counted.
    Dim Before As Integer = LogText.Length
    Dim Started As New Stopwatch
    Started.Start()
    evnt.Run()
    ' Run returns only after the one-second Sleep task, so at least 1000 ms have passed.
    Assert.True(Started.ElapsedMilliseconds >= 1000)
    WaitForFile(Marker)
    Dim Lines As String() = LogText.Substring(Before).Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    ' Two lines only: the missing program adds no log line of its own, yet the run goes on to
    ' touch.
    Assert.Equal(2, Lines.Length)
    Assert.EndsWith("Sleeping 1 seconds", Lines(0))
    Assert.EndsWith("Running /usr/bin/touch", Lines(1))
    Assert.Equal(clsCommon.eReturnCode.Success, evnt.Tasks(2).Run)
  End Sub

  <Fact>
  Public Sub TaskOfUndefinedTypeLogsItsErrorAndFails()
    Dim evnt As New clsEvent
    evnt.Tasks.Add(NewTask(clsCommon.eTaskType.Undefined, String.Empty))
    evnt.Tasks.Add(NewTask(clsCommon.eTaskType.Sleep, "0"))
    ' The Undefined task makes the whole event return Failure, though the Sleep task after it is
    ' well formed.
    Assert.Equal(clsCommon.eReturnCode.Failure, evnt.Run)
    Assert.Contains("ERROR: TaskType undefined!", LogText)
  End Sub

End Class
