' Runs the main window of an event scheduler. On load it reads the settings and saved events,
' moves forward the dates of events that were missed, hands each event to clsScheduler and shows
' it as a ucEventDisplay in lstEvents. m_EventDisplays, keyed by event ID, feeds both the list and
' the saved file, and adds, edits, deletes and date changes all end in CollectionChanged, which
' rebinds the list and saves every event. Handlers called by clsScheduler and clsJolie marshal
' onto the Dispatcher before touching controls. Closing goes through only when m_CloseAccepted is
' set or Shift is held; otherwise the window minimizes to the tray icon, and the icon and its menu
' are disposed once the window has closed.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports CybeTo.clsCommon

Public Class MainWindow
   Inherits Window
   Implements IDisposable

   ''' <summary>
   ''' HKCU Run key, read on load and written by the autostart menu item; the value name is the
   ''' product name.
   ''' </summary>
   Private Const cAutoRunKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"

   ''' <summary>
   ''' Closing cancels itself unless this is True or Shift is held. The exit menu items and the
   ''' duplicate-instance check set it.
   ''' </summary>
   Private m_CloseAccepted As Boolean = False
   ''' <summary>
   ''' Keyed by event ID. Its Values are bound to lstEvents, so their order is also the order Ctrl+1
   ''' to Ctrl+9 count in.
   ''' </summary>
   Private m_EventDisplays As New Dictionary(Of Guid, ucEventDisplay)
   ''' <summary>
   ''' Set by CheckIfDatePassed while events load, and cleared after the single warning is shown.
   ''' </summary>
   Private m_MissedRun As Boolean = False
   ''' <summary>
   ''' One-shot delay for the Ctrl+digit shortcuts; Tag carries the chosen event number to the Tick
   ''' handler.
   ''' </summary>
   Private WithEvents m_Timer As New DispatcherTimer

   ''' <summary>
   ''' These delegate types let the handlers re-invoke themselves on the UI thread.
   ''' </summary>
   Private Delegate Sub CommandFileExecutingDelegate(ByVal Running As Boolean)
   Private Delegate Sub JolieMessageDelegate(ByVal Text As String)
   Private Delegate Sub UpdateNextDateDelegate(ByVal [Event] As clsEvent)

#Region "IDisposable Support"
   Private disposedValue As Boolean ' To detect redundant calls

   ' This code added by Visual Basic to correctly implement the disposable pattern.
   Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
   End Sub

   ''' <summary>
   ''' The body runs once; disposedValue is set even when disposing is False, so later calls do
   ''' nothing.
   ''' </summary>
   Protected Overridable Sub Dispose(disposing As Boolean)
      If Not Me.disposedValue Then
         If disposing Then
            m_NotifyIcon.Icon?.Dispose()
            m_NotifyIcon?.Dispose()
            m_NotifyStrip.Dispose()
         End If
      End If
      Me.disposedValue = True
   End Sub
#End Region

#Region "Constructor"
   Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

   End Sub
#End Region

#Region "Systray"

   ' Dispose will take care of these if we are closing
   Private WithEvents m_mnuExit As New Forms.ToolStripMenuItem("Exit"), m_mnuLog As New Forms.ToolStripMenuItem("Open log file"),
                      m_mnuShow As New Forms.ToolStripMenuItem("Show main window"), m_NotifyIcon As New Forms.NotifyIcon
   Private m_NotifyStrip As New Forms.ContextMenuStrip

   ''' <summary>
   ''' Restoring from minimized makes StateChanged bring back the taskbar button and hide the tray
   ''' icon. Toggling Topmost raises the window to the front without leaving it on top.
   ''' </summary>
   Private Sub ClickOrShowOnNotifyIcon()
      Try
         If Me.WindowState = WindowState.Minimized Then
            Me.WindowState = WindowState.Normal
            Me.Show()
         Else
            Me.Focus()
         End If
         Me.Topmost = True : Me.Topmost = False
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub EndSystray()
      Try
         ' If the NotifyIcon is visible, then setting the Icon to nothing,
         ' or disposing it, will leave a lingering icon in the systray.
         ' However, setting it to Not visible will destroy it to the
         ' OS.
         If m_NotifyIcon.Icon IsNot Nothing Then
            m_NotifyIcon.Visible = False
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   ''' <summary>
   ''' Called from Loaded after the settings are read. The icon is visible only if the window is
   ''' already minimized to the tray at this point.
   ''' </summary>
   Private Sub InitiateSystray()

      Try

         m_NotifyStrip.Items.Add(m_mnuShow)
         m_NotifyStrip.Items.Add(m_mnuLog)
         m_NotifyStrip.Items.Add(m_mnuExit)

         m_NotifyIcon.Icon = My.Resources.ScheduleIcon
         m_NotifyIcon.ContextMenuStrip = m_NotifyStrip
         ' Started minimized to the tray, StateChanged has already hidden the taskbar button.
         m_NotifyIcon.Visible = Not Me.ShowInTaskbar
         m_NotifyIcon.Text = "CybeTo"

         m_NotifyIcon.BalloonTipTitle = "CybeTo"
         m_NotifyIcon.BalloonTipText = "is still running!"


      Catch ex As Exception
         clsError.ShowError(ex)
      End Try

   End Sub
   ''' <summary>
   ''' Minimizing hides the taskbar button only when MinimizeToSystray is set. Any other state
   ''' restores the button and hides the icon, so the tray icon shows only while the window is
   ''' minimized there.
   ''' </summary>
   Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles MyBase.StateChanged
      Try
         If Me.WindowState = WindowState.Minimized Then
            If clsSettings.MinimizeToSystray = True Then
               Me.ShowInTaskbar = False
               m_NotifyIcon.Visible = True
            End If
         Else
            Me.ShowInTaskbar = True
            m_NotifyIcon.Visible = False
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   ' Systray notify events
   Private Sub m_mnuExit_Click(sender As Object, e As EventArgs) Handles m_mnuExit.Click
      m_CloseAccepted = True
      Me.Close()
   End Sub
   Private Sub m_mnuLog_Click(sender As Object, e As EventArgs) Handles m_mnuLog.Click
      ' Reuses the window menu handler, which ignores its arguments.
      mnuOpenLog_Click(sender, Nothing)
   End Sub
   Private Sub m_mnuShow_Click(sender As Object, e As EventArgs) Handles m_mnuShow.Click
      ClickOrShowOnNotifyIcon()
   End Sub
   Private Sub m_NotifyIcon_MouseDoubleClick(sender As Object, e As Forms.MouseEventArgs) Handles m_NotifyIcon.MouseDoubleClick
      If e.Button = Forms.MouseButtons.Left Then
         ClickOrShowOnNotifyIcon()
      End If
   End Sub

#End Region

#Region "Properties"

#End Region

#Region "Methods"
   ''' <summary>
   ''' Handlers are attached before Initialize, and the dictionary key is read from the display's
   ''' Event after Initialize. A duplicate ID makes Add throw before the scheduler is touched, and
   ''' the error is shown. CollectionChanged then rebinds and saves.
   ''' </summary>
   Private Sub AddEvent(ByVal pEvent As clsEvent)
      Try

         Dim lNewEventDisplay As New ucEventDisplay
         lNewEventDisplay.IsInList = True

         AddHandler lNewEventDisplay.EditEvent, AddressOf EditEvent
         AddHandler lNewEventDisplay.DeleteEvent, AddressOf DeleteEvent

         lNewEventDisplay.Initialize(pEvent)

         m_EventDisplays.Add(lNewEventDisplay.Event.ID, lNewEventDisplay)
         clsScheduler.AddEvent(lNewEventDisplay.Event)
         CollectionChanged()

      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub btnAddEvent_Click(sender As Object, e As RoutedEventArgs) Handles btnAddEvent.Click
      Try

         Dim lEventEdit As New winEventEdit
         ' ShowDialog returns a nullable Boolean, and only True adds the event.
         If lEventEdit.ShowDialog Then
            AddEvent(lEventEdit.Event)
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub CheckIfDatePassed(ByVal [Event] As clsEvent)
      ' This method is used to check if we should issue a warning on startup
      ' It also moves the date forward so that we do not run the event as soon
      ' as we start the Scheduler.

      If [Event].RepeatType = eRepeatType.Undefined Or [Event].RepeatType = eRepeatType.OnDemand Then Exit Sub

      ' If the NextEventDate is previous to Now, then the event has not run
      ' even if it has been forwarded at a previous startup
      Do Until [Event].NextEventDate >= Now
         ' Each pass logs the missed date and advances it through UpdateNextDate, which also drops
         ' the time. Example: a daily event (RepeatOccurence 1) due three days ago at 09:00 logs
         ' that date, then the following two midnights and today's midnight (still before Now),
         ' and stops at tomorrow 00:00. That is four log lines.
         m_MissedRun = True

         Call clsLogger.Log(String.Format(
                           """{0}"" did not run on {1}.", [Event].EventName, [Event].NextEventDate.ToShortDateString))

         UpdateNextDate([Event])

         ' A one-time event cannot be moved forward
         If [Event].RepeatType = eRepeatType.Once Then Exit Do

      Loop

   End Sub
   Private Sub CheckIfRunning()
      Try

         ' The current process is included in the result, so a count above one means another
         ' instance with the same product name is running.
         Dim lProcList() = System.Diagnostics.Process.GetProcessesByName(My.Application.Info.ProductName)

         If lProcList.Count > 1 Then

            MessageBox.Show("CybeTo is already running!")

            ' Lets the Closing handler accept this close instead of minimizing.
            m_CloseAccepted = True
            Me.Close()

         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub CollectionChanged()

      Try
         ' The dictionary raises no change notifications, so ItemsSource is cleared and reassigned
         ' to make the list re-read it.
         lstEvents.ItemsSource = Nothing
         lstEvents.ItemsSource = m_EventDisplays.Values

         Dim lEvents As New List(Of clsEvent)

         For Each lDisplay In m_EventDisplays.Values
            lEvents.Add(lDisplay.Event)
         Next
         ' Saves the full event list on every change, so each add, edit, delete or date update is
         ' written at once.
         clsEventSaver.SaveEvents(lEvents)
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub DeleteEvent(ID As Guid)
      Try
         ' Removing an unknown ID from a Dictionary just returns False, so a repeated delete does
         ' not throw here.
         m_EventDisplays.Remove(ID)
         clsScheduler.RemoveEvent(ID)
         CollectionChanged()
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub EditEvent(ID As Guid)
      Try
         ' The indexer throws for an unknown ID; the Catch shows that error.
         Dim lDisplay As ucEventDisplay = m_EventDisplays(ID)
         Dim lEdit As New winEventEdit(lDisplay.Event)

         If lEdit.ShowDialog = True Then
            ' The same display object is reinitialized with the edited event, and the scheduler
            ' gets the edited copy too.
            lDisplay.Initialize(lEdit.Event)
            m_EventDisplays(ID) = lDisplay
            clsScheduler.UpdateEvent(lEdit.Event)
            CollectionChanged()
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub EventChanged(ChangedEvent As clsEvent)
      Try
         ' The display and scheduler entry are dropped so that AddEvent can rebuild them and save
         ' under the same ID.
         m_EventDisplays.Remove(ChangedEvent.ID)
         clsScheduler.RemoveEvent(ChangedEvent.ID)

         AddEvent(ChangedEvent)

      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
      Dispose()
   End Sub
   Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
      Try
         ' Holding Shift while closing also exits the program instead of minimizing to the tray.
         If m_CloseAccepted = True OrElse My.Computer.Keyboard.ShiftKeyDown Then
            clsSettings.Save()
            EndSystray()
            clsLogger.Log("CybeTo closing.")

         Else
            ' Cancelling keeps the program running; the balloon is given a 1000 ms timeout.
            e.Cancel = True
            Me.WindowState = WindowState.Minimized
            m_NotifyIcon.ShowBalloonTip(1000)
         End If


      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   ''' <summary>
   ''' Runs after Loaded, so clsSettings has already been loaded when BackupPath is tested.
   ''' </summary>
   Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles MyBase.ContentRendered
      ' If this is the first run, BackupPath is not set yet.
      ' Show the settings window
      If clsSettings.BackupPath = String.Empty Then
         mnuSettings_Click(mnuSettings, Nothing)
      End If
   End Sub
   Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try

         clsSettings.Load()

         If clsCommon.RunMinimized = True Then
            ' Minimizing here raises StateChanged before InitiateSystray runs, which is why
            ' InitiateSystray reads ShowInTaskbar.
            Me.WindowState = WindowState.Minimized
         End If

         clsCommon.DataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Sample Author\CybeTo\"

         ' Setting IsChecked in code raises no Click, so the handler only copies later user
         ' changes back to settings.
         mnuSystray.IsChecked = clsSettings.MinimizeToSystray
         AddHandler mnuSystray.Click, AddressOf mnuSystray_Click


         Dim lEvents As List(Of clsEvent) = clsEventSaver.LoadEvents

         InitiateSystray()
         ' When the scheduler hands an event to its executor, UpdateNextDate advances that event's
         ' date.
         AddHandler clsScheduler.SentToExecutor, AddressOf UpdateNextDate

         clsLogger.InitLog(clsCommon.DataPath)

         ' The flag is only ever set to True here.
         If clsJolie.Ping Then
            clsCommon.HTTPJolieAvailable = True
         End If

         Call CheckHttpJolie()

         AddHandler clsJolie.Message, AddressOf JolieMessage
         AddHandler clsJolie.CommandFileExecuting, AddressOf CommandFileExecuting

         ' Opened read-only; only the presence of the product-name value is checked.
         Dim lAutostart As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cAutoRunKey)
         If lAutostart.GetValueNames.Contains(My.Application.Info.ProductName) Then
            mnuAutostart.IsChecked = True
         End If
         lAutostart.Close()

         Dim lNewEventDisplay As ucEventDisplay

         For Each ev As clsEvent In lEvents

            ' Dates are advanced before the display is built, so Initialize shows the moved date.
            CheckIfDatePassed(ev)

            lNewEventDisplay = New ucEventDisplay
            AddHandler lNewEventDisplay.EditEvent, AddressOf EditEvent
            AddHandler lNewEventDisplay.DeleteEvent, AddressOf DeleteEvent

            lNewEventDisplay.Initialize(ev)
            lNewEventDisplay.IsInList = True

            m_EventDisplays.Add(ev.ID, lNewEventDisplay)
            clsScheduler.AddEvent(ev)
         Next ev
         CollectionChanged()

         CheckIfRunning()

         ' The warning is shown once, however many events were missed.
         If m_MissedRun Then
            MessageBox.Show("One or more events did not execute" & vbCrLf &
                            "because CybeTo was not running!" & vbCrLf &
                            "Check the log file.", "CybeTo", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            m_MissedRun = False
         End If


      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub CommandFileExecuting(ByVal Running As Boolean)
      ' Dispatcher.Invoke is synchronous; this method runs again on the UI thread with the same
      ' argument, and the worker call returns after it.
      If Not Me.Dispatcher.CheckAccess Then
         Me.Dispatcher.Invoke(New CommandFileExecutingDelegate(AddressOf CommandFileExecuting), New Object() {Running})
         Exit Sub
      End If

      If Running = True Then
         ' While a command file runs, the main panel is disabled and the list is replaced by the
         ' running notice.
         dockMain.IsEnabled = False
         lstEvents.Visibility = Visibility.Collapsed
         txtCommandRunning.Visibility = Visibility.Visible
      Else
         dockMain.IsEnabled = True
         lstEvents.Visibility = Visibility.Visible
         txtCommandRunning.Visibility = Visibility.Collapsed
      End If

   End Sub
   Private Sub JolieMessage(ByVal Text As String)
      If Not Me.Dispatcher.CheckAccess Then
         Me.Dispatcher.Invoke(New JolieMessageDelegate(AddressOf JolieMessage), New Object() {Text})
         Exit Sub
      End If

      txtMessage.Text = Text
   End Sub
   Private Sub MainWindow_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyUp
      Try
         ' Check if Ctrl-1 to Ctrl-9
         If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key >= Input.Key.D1 AndAlso e.Key <= Input.Key.D9 Then
            ' WPF Key values D1 to D9 follow D0, so subtracting D0 gives the event number:
            ' Ctrl+3 is Key.D3, which gives 3.
            Dim lEventNumber As Integer = e.Key - Input.Key.D0
            ' Numbers above the list count are ignored; for example, Ctrl+3 with two events does
            ' nothing. The event runs from the timer tick 100 ms later.
            If lEventNumber <= lstEvents.Items.Count Then
               m_Timer.Tag = lEventNumber
               m_Timer.Interval = New TimeSpan(0, 0, 0, 0, 100)
               m_Timer.Start()
            End If
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
      Dim lAbout As New winAbout
      lAbout.ShowDialog()
   End Sub
   ''' <summary>
   ''' When Click fires, IsChecked already holds the new state. Checking asks for confirmation
   ''' first; unchecking removes the Run value; answering No unchecks the item again.
   ''' </summary>
   Private Sub mnuAutostart_Click(sender As Object, e As RoutedEventArgs) Handles mnuAutostart.Click
      Try
         Dim lMsg As String = "PLEASE NOTE!" & vbCrLf & vbCrLf &
            "Starting CybeTo automatic at Windows startup" & vbCrLf &
            "is not recommended if you are using HTTPJolie." & vbCrLf &
            "If it is started before DVD Profiler, then it will sense that" & vbCrLf &
            "HTTPJolie is not available, and turn off HTTPJolie integration." & vbCrLf & vbCrLf &
            "You can check out my SlowStarter program that lets you determine" & vbCrLf &
            "the order in which programs are started at Windows startup." & vbCrLf & vbCrLf &
            "Do you still want to activate automatic startup?"

         Dim lOk As Boolean = False

         If mnuAutostart.IsChecked Then
            lOk = (MessageBox.Show(lMsg, "CybeTo", MessageBoxButton.YesNo) = MessageBoxResult.Yes)
         End If

         Dim lAppName As String = My.Application.Info.ProductName
         Dim lExePath As String = My.Application.Info.DirectoryPath & "\" & lAppName & ".exe"

         ' Opened writable because the value may be set or deleted.
         Dim lAutostart As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cAutoRunKey, True)

         If mnuAutostart.IsChecked = False Then
            If lAutostart.GetValueNames.Contains(lAppName) Then
               lAutostart.DeleteValue(lAppName)
               clsSettings.Autostart = False
            End If
         Else
            If lOk Then
               Dim lCmdLine As String
               ' minimized advanced
               If clsSettings.Advanced Then
                  lCmdLine = " minimized advanced"
               Else
                  lCmdLine = " minimized"
               End If
               ' Quoted, so a folder with spaces is not cut at the first one.
               lAutostart.SetValue(lAppName, """" & lExePath & """" & lCmdLine)
            Else
               mnuAutostart.IsChecked = False
            End If
         End If
         lAutostart.Close()

      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
      m_CloseAccepted = True
      Me.Close()
   End Sub
   Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click

      Try
         Dim lHelpFile As String = My.Application.Info.DirectoryPath & "\" & "CybeTo.chm"

         ' A missing help file is ignored silently.
         If IO.File.Exists(lHelpFile) Then
            Process.Start(lHelpFile)
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub mnuOpenLogFolder_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpenLogFolder.Click
      Try
         clsLogger.OpenLogFolder()
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub mnuOpenLog_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpenLog.Click
      Try
         clsLogger.ShowLog()
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try

   End Sub
   Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
      Dim lSettings As New winSettings
      lSettings.ShowDialog()
      ' The settings dialog may have changed UseHttpJolie, so the label is refreshed after it
      ' closes.
      Call CheckHttpJolie()

   End Sub
   Private Sub mnuSystray_Click(sender As Object, e As RoutedEventArgs)
      clsSettings.MinimizeToSystray = mnuSystray.IsChecked
   End Sub
   Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick

      Try
         ' Stopped first so each key press runs its event only once.
         m_Timer.Stop()
         Dim lEventNumber As Integer = m_Timer.Tag

         ' Convert from eventnumber to index
         m_EventDisplays.Values(lEventNumber - 1).Event.Run()

      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub UpdateNextDate([Event] As clsEvent)
      ' Used to set the next date in case of repeate event.
      ' Sent from the Scheduler so that the event list is kept current.
      Try

         ' The scheduler may call from another thread. Invoke re-enters this method on the UI
         ' thread and blocks the caller until it finishes.
         If Not Me.Dispatcher.CheckAccess() Then
            Me.Dispatcher.Invoke(New UpdateNextDateDelegate(AddressOf UpdateNextDate), New Object() {[Event]})
            Exit Sub
         End If

         With [Event]

            Dim lNextDate As Date

            ' Weekly adds RepeatOccurence×7 days, so 2 gives 14 days. Monthly uses DateAdd, which
            ' clamps to the month's end: 31 January plus one month gives the last day of February.
            ' Once keeps the date, and any other repeat type leaves lNextDate at its default Date
            ' value.
            Select Case .RepeatType
               Case eRepeatType.Once
                  lNextDate = .NextEventDate
               Case eRepeatType.Daily
                  lNextDate = DateAdd(DateInterval.Day, .RepeatOccurence, .NextEventDate)
               Case eRepeatType.Weekly
                  lNextDate = DateAdd(DateInterval.Day, (.RepeatOccurence * 7), .NextEventDate)
               Case eRepeatType.Monthly
                  lNextDate = DateAdd(DateInterval.Month, .RepeatOccurence, .NextEventDate)
            End Select

            ' The time part is dropped, so the stored next date is always midnight.
            .NextEventDate = lNextDate.Date

            ' The scheduler is updated only when a display with the same ID is found; the list is
            ' still rebound and saved either way.
            For i As Integer = 0 To m_EventDisplays.Count - 1

               Dim lEvent As ucEventDisplay = m_EventDisplays.Values(i)

               If lEvent.Event.ID = [Event].ID Then
                  lEvent.Initialize([Event])
                  m_EventDisplays([Event].ID) = lEvent
                  clsScheduler.UpdateEvent([Event])
                  Exit For
               End If
            Next i

            CollectionChanged()

         End With

      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub
   Private Sub CheckHttpJolie()
      Try
         ' Only the label changes here; the setting itself is left as it is.
         If clsSettings.UseHttpJolie Then
            txtJolie.Text = "HTTPJolie will be used"
            txtJolie.Foreground = Brushes.Green
         Else
            txtJolie.Text = "HTTPJolie will not be used"
            txtJolie.Foreground = Brushes.Red
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

#End Region

End Class
