' A WPF user control that shows one clsEvent and edits it in place. Initialize copies the event's
' fields into the controls and then attaches change handlers, so later edits are written straight
' back to that same clsEvent object. IsInList switches between a read-only list row with Delete,
' Edit and Run buttons and an editable form. CheckDate recolours the background whenever the date,
' time or repeat type changes. Delete and Edit are not carried out here: the control raises
' DeleteEvent or EditEvent with the event's ID for its host to handle.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class ucEventDisplay

    Event DeleteEvent(ByVal EventID As Guid)
    Event EditEvent(ByVal EventID As Guid)
    Private m_IsInList As Boolean
    ''' <summary>
    ''' Set to True by every name edit and cleared when the name box loses focus.
    ''' </summary>
    Private m_NameChanged As Boolean = False
    ''' <summary>
    ''' The event being shown, assigned by Initialize. Every handler reads or writes it, so
    ''' Initialize must run before the user interacts with the control.
    ''' </summary>
    Public [Event] As clsEvent

    Public Property IsInList As Boolean
        Get
            Return Me.m_IsInList
        End Get
        Set(value As Boolean)

            Try
                Me.m_IsInList = value
                ' True shows the buttons and disables the inputs. False only hides the buttons and
                ' does not re-enable the inputs.
                If (Me.m_IsInList) Then
                    Me.btnDelete.Visibility = Windows.Visibility.Visible
                    Me.btnEdit.Visibility = Windows.Visibility.Visible
                    Me.btnRun.Visibility = Windows.Visibility.Visible
                    Me.txtEventName.IsEnabled = False
                    Me.numRecurrence.IsEnabled = False
                    Me.cboRepeateType.IsEnabled = False
                    Me.pickTime.IsEnabled = False
                    Me.pickDate.IsEnabled = False
                Else
                    Me.btnDelete.Visibility = Windows.Visibility.Collapsed
                    Me.btnEdit.Visibility = Windows.Visibility.Collapsed
                    Me.btnRun.Visibility = Windows.Visibility.Collapsed
                End If
            Catch Ex As System.Exception
                clsError.ShowError(Ex)
            End Try

        End Set
    End Property

    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        '----------------------------------------
        ' Tell parent to delete this event.
        '----------------------------------------
        Try
            Dim DeleteOK As Boolean = True
            ' The prompt is shown only when the event has tasks, so an event with zero tasks is
            ' deleted without asking.
            Dim Msg As String = $"Are you sure you want to delete this event and its {Me.Event.Tasks.Count} task(s)?"
            If (Me.Event.Tasks.Count > 0) Then
                DeleteOK = MessageBox.Show(Msg, "CybeTo", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes
            End If
            If (DeleteOK) Then
                ' The parent removes the event. This control only reports which ID was chosen.
                RaiseEvent DeleteEvent(Me.Event.ID)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    '-     B E G I N     P U B L I C     M E M B E R S     -----------------------------------------------------------------------------------

    Public Sub Initialize(p_Event As clsEvent)

        Try
            Me.Event = p_Event
            With Me.Event

                Me.txtEventName.Text = .EventName

                Me.numRecurrence.Value = .RepeatOccurence
                ' The enum value is used directly as the list index, so the combo's item order
                ' must match the numeric values of eRepeatType.
                Me.cboRepeateType.SelectedIndex = .RepeatType

                ' Once hides the count and shows "Run". OnDemand also hides the time panel. Other
                ' repeat types keep the layout defined in the markup.
                If (Me.cboRepeateType.SelectedIndex = clsCommon.eRepeatType.Once) Then
                    Me.numRecurrence.Visibility = Windows.Visibility.Hidden
                    Me.txtRunEvery.Text = "Run"
                ElseIf Me.cboRepeateType.SelectedIndex = clsCommon.eRepeatType.OnDemand Then
                    Me.numRecurrence.Visibility = Windows.Visibility.Hidden
                    Me.spTime.Visibility = Windows.Visibility.Hidden
                    Me.txtRunEvery.Text = "Run"
                End If

                Me.pickDate.SelectedDate = .NextEventDate
                Me.pickTime.Value = .EventTime

                If (.Tasks.Count = 1) Then
                    Me.txtNumTasks.Text = "1 task"
                Else
                    Me.txtNumTasks.Text = $"{ .Tasks.Count} tasks"
                End If

            End With
            ' If the picker's date or time is empty, .Value throws here, and the catch skips the
            ' AddHandler calls below.
            Me.CheckDate(Me.pickDate.SelectedDate.Value, Me.pickTime.Value.Value)
            ' Handlers are attached only after the controls are filled, so loading them does not
            ' write back into the event. Calling Initialize a second time would attach every
            ' handler twice.
            AddHandler Me.txtEventName.TextChanged, AddressOf txtEventName_TextChanged
            AddHandler Me.txtEventName.LostFocus, AddressOf txtEventName_LostFocus
            AddHandler Me.cboRepeateType.SelectionChanged, AddressOf cboRepeateType_SelectionChanged
            AddHandler Me.numRecurrence.ValueChanged, AddressOf numRecurrence_ValueChanged
            AddHandler Me.pickDate.SelectedDateChanged, AddressOf pickDate_SelectedDateChanged
            AddHandler Me.pickTime.ValueChanged, AddressOf pickTime_ValueChanged
        Catch Ex As System.Exception
            clsError.ShowError(Ex)
        End Try

    End Sub

    Private Sub numRecurrence_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        Try
            Me.Event.RepeatOccurence = Me.numRecurrence.Value
        Catch Ex As System.Exception
            clsError.ShowError(Ex)
        End Try
    End Sub

    Private Sub pickDate_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            Me.Event.NextEventDate = Me.pickDate.SelectedDate.Value
            Me.CheckDate(Me.pickDate.SelectedDate.Value, Me.pickTime.Value.Value)
        Catch Ex As System.Exception
            clsError.ShowError(Ex)
        End Try
    End Sub

    Private Sub pickTime_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        Try
            Me.Event.EventTime = Me.pickTime.Value.Value
            Me.CheckDate(Me.pickDate.SelectedDate.Value, Me.pickTime.Value.Value)
        Catch Ex As System.Exception
            clsError.ShowError(Ex)
        End Try
    End Sub

    Private Sub txtEventName_LostFocus(sender As Object, e As RoutedEventArgs)
        Try
            ' Only resets the flag. Nothing here saves the name on focus loss, because TextChanged
            ' has already stored it.
            If (Me.m_NameChanged) Then
                Me.m_NameChanged = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub txtEventName_TextChanged(sender As Object, e As TextChangedEventArgs)
        Try
            ' Writes on every keystroke, so the event's name always matches the box.
            Me.Event.EventName = Me.txtEventName.Text
            Me.m_NameChanged = True
        Catch Ex As Exception
            clsError.ShowError(Ex)
        End Try
    End Sub

    Private Sub btnRun_Click(sender As Object, e As RoutedEventArgs) Handles btnRun.Click
        ' Runs the event directly rather than asking the parent.
        Me.Event.Run()
    End Sub

    Private Sub CheckDate(NextDate As Date, EventTime As Date)

        Try
            ' Only the time-of-day part of EventTime is used. For example, a picked date at 00:00
            ' with an EventTime of 09:15 gives 09:15 on that date, which is then compared with
            ' Now.
            Dim EventDateTime As Date = NextDate + EventTime.TimeOfDay
            ' OnDemand is checked first, so an on-demand event is never shown pink, even when its
            ' date has passed.
            If Me.cboRepeateType.SelectedIndex = clsCommon.eRepeatType.OnDemand Then
                Me.Background = New BrushConverter().ConvertFromString("#DAF1F7")
            ElseIf (EventDateTime < Now) Then
                Me.Background = Brushes.Pink
            Else
                Me.Background = Brushes.White
            End If
        Catch Ex As System.Exception
            clsError.ShowError(Ex)
        End Try

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs) Handles btnEdit.Click
        RaiseEvent EditEvent(Me.Event.ID)
    End Sub

    Private Sub cboRepeateType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            ' Stores the list index as the repeat type, which relies on the same item order as
            ' Initialize.
            Me.Event.RepeatType = Me.cboRepeateType.SelectedIndex
            If (Me.cboRepeateType.SelectedIndex = clsCommon.eRepeatType.Once) Then
                Me.numRecurrence.Visibility = Windows.Visibility.Hidden
                Me.txtRunEvery.Text = "Run"
                Me.spTime.Visibility = Windows.Visibility.Visible
            ElseIf Me.cboRepeateType.SelectedIndex = clsCommon.eRepeatType.OnDemand Then
                ' Clears the stored date for on-demand events. The picker still shows its old
                ' date, so it is the picker's date that CheckDate receives below.
                Me.Event.NextEventDate = Nothing
                Me.numRecurrence.Visibility = Windows.Visibility.Hidden
                Me.txtRunEvery.Text = "Run"
                Me.spTime.Visibility = Windows.Visibility.Collapsed
            Else
                Me.numRecurrence.Visibility = Windows.Visibility.Visible
                Me.txtRunEvery.Text = "Run every"
                Me.spTime.Visibility = Windows.Visibility.Visible
            End If
            ' Recolours the control, because the OnDemand colour depends on the new selection and
            ' not only on the date.
            Me.CheckDate(Me.pickDate.SelectedDate.Value, Me.pickTime.Value.Value)
        Catch Ex As System.Exception
            clsError.ShowError(Ex)
        End Try
    End Sub

End Class
