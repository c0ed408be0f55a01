' Edits an event's ordered list of tasks in a dialog, starting from either a supplied event or a
' new one with default repeat settings. Each task is wrapped in a ucTaskDisplay control held in
' m_TaskList, which is the list box's item source and the working copy of the order. Add, edit,
' delete and reorder actions change only m_TaskList, and the controls report edit and delete
' requests back through events. The event's Tasks collection is rewritten from m_TaskList only
' when OK is pressed, so Cancel leaves it as it was.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Class winEventEdit
    Private m_Event As clsEvent
    ''' <summary>
    ''' Working copy of the tasks in display order; only btnOk_Click copies it into m_Event.Tasks.
    ''' </summary>
    Private m_TaskList As New ObservableCollection(Of ucTaskDisplay)
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' m_Event stays Nothing with the parameterless constructor, and the Loaded handler then
    ''' creates a fresh event.
    ''' </summary>
    Public Sub New(ByVal p_Event As clsEvent)
        InitializeComponent()
        m_Event = p_Event
    End Sub
    Public ReadOnly Property NumTasks As Integer
        Get
            Return m_TaskList.Count
        End Get
    End Property
    Public ReadOnly Property [Event] As clsEvent
        Get
            Return m_Event
        End Get
    End Property
    ''' <summary>
    ''' Wraps the task in a display control and subscribes to its delete and edit events, so the
    ''' control can hand its clsTask back to DeleteTask or EditTask. Reordering only makes sense
    ''' with two or more tasks, so the Up and Down buttons are enabled once the count passes 1.
    ''' </summary>
    Private Sub AddTask(ByVal Task As clsTask)
        Try
            Dim tskComponent As New ucTaskDisplay(Task)
            AddHandler tskComponent.DeleteTask, AddressOf DeleteTask
            AddHandler tskComponent.EditTask, AddressOf EditTask
            m_TaskList.Add(tskComponent)
            Me.CollectionChanged()
            If m_TaskList.Count > 1 Then
                btnUp.IsEnabled = True
                btnDown.IsEnabled = True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnAddTask_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnAddTask.Click
        Try
            Dim win As New winTaskEdit
            If win.ShowDialog Then
                Me.AddTask(win.Task)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
    ''' <summary>
    ''' Clears the event's tasks and re-adds them in the list's current order, so any reordering
    ''' becomes the saved task order.
    ''' </summary>
    Private Sub btnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOk.Click
        Try
            m_Event.Tasks.Clear()
            For Each tskDisplay As ucTaskDisplay In m_TaskList
                m_Event.Tasks.Add(tskDisplay.Task)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Me.DialogResult = True
    End Sub
    ''' <summary>
    ''' Clearing ItemsSource and then setting it again makes the list box rebuild every item, so
    ''' changed task contents are redrawn.
    ''' </summary>
    Private Sub CollectionChanged()
        Try
            lstTasks.ItemsSource = Nothing
            lstTasks.ItemsSource = m_TaskList
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors AddTask: once fewer than two tasks remain, the Up and Down buttons are disabled.
    ''' </summary>
    Private Sub DeleteTask(ByVal Task As clsTask)
        Try
            m_TaskList.RemoveAt(GetIndex(Task))
            Me.CollectionChanged()
            If m_TaskList.Count < 2 Then
                btnUp.IsEnabled = False
                btnDown.IsEnabled = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub EditTask(ByVal Task As clsTask)
        Try
            Dim win As New winTaskEdit(Task)
            If win.ShowDialog Then
                m_TaskList.Item(GetIndex(Task)).Task = Task
                Me.CollectionChanged()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the first display control whose task has the same ID and returns its position, or -1
    ''' when no ID matches.
    ''' </summary>
    Private Function GetIndex(ByVal Task As clsTask) As Integer
        GetIndex = -1
        Try
            For n As Integer = 0 To m_TaskList.Count - 1
                If m_TaskList(n).Task.ID = Task.ID Then
                    GetIndex = n
                    Exit For
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Up and Down swap the selected item with its neighbour in m_TaskList. For example, with four
    ''' items and index 2 selected, Up swaps items 1 and 2 and reselects index 1. Marking the key as
    ''' handled stops the list box from also moving the selection with its own arrow-key navigation.
    ''' At either end the swap is skipped, but the key is still consumed.
    ''' </summary>
    Private Sub lstTasks_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles lstTasks.PreviewKeyDown
        Try
            Dim idx As Integer = lstTasks.SelectedIndex
            If idx >= 0 Then
                If e.Key = Key.Up AndAlso idx > 0 Then
                    Dim tmp As ucTaskDisplay = m_TaskList(idx - 1)
                    m_TaskList(idx - 1) = m_TaskList(idx)
                    m_TaskList(idx) = tmp
                    idx -= 1
                ElseIf e.Key = Key.Down AndAlso idx < lstTasks.Items.Count - 1 Then
                    Dim tmp As ucTaskDisplay = m_TaskList(idx + 1)
                    m_TaskList(idx + 1) = m_TaskList(idx)
                    m_TaskList(idx) = tmp
                    idx += 1
                End If
                ' Any key with a selection rebuilds the list, and the selection is then restored
                ' because rebuilding clears it.
                Me.CollectionChanged()
                lstTasks.SelectedIndex = idx
                If e.Key = Key.Up Or e.Key = Key.Down Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A new event defaults to a daily repeat with occurrence 1, starting tomorrow (today's date
    ''' plus one day). An existing event has its tasks loaded through AddTask, and only that branch
    ''' enables OK in this code.
    ''' </summary>
    Private Sub winEventEdit_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            If m_Event Is Nothing Then
                m_Event = New clsEvent
                m_Event.NextEventDate = DateAdd(DateInterval.Day, 1, Now.Date)
                m_Event.RepeatType = clsCommon.eRepeatType.Daily
                m_Event.RepeatOccurence = 1
            Else
                For Each tsk As clsTask In m_Event.Tasks
                    AddTask(tsk)
                Next
                btnOk.IsEnabled = True
            End If
            eventDisplay.Initialize(m_Event)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected control one place up by removing it and reinserting it at idx - 1. The
    ''' condition rules out both no selection (-1) and the first row.
    ''' </summary>
    Private Sub btnUp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnUp.Click
        Try
            If lstTasks.Items.Count > 1 AndAlso lstTasks.SelectedIndex > 0 Then
                Dim idx As Integer = lstTasks.SelectedIndex
                Dim t As ucTaskDisplay = m_TaskList(idx)
                m_TaskList.RemoveAt(idx)
                m_TaskList.Insert(idx - 1, t)
                lstTasks.SelectedIndex = idx - 1
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected control one place down. The extra check on SelectedIndex &gt;= 0 is
    ''' needed because -1 would otherwise pass the upper-bound check.
    ''' </summary>
    Private Sub btnDown_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnDown.Click
        Try
            If lstTasks.Items.Count > 1 AndAlso lstTasks.SelectedIndex < lstTasks.Items.Count - 1 AndAlso lstTasks.SelectedIndex >= 0 Then
                Dim idx As Integer = lstTasks.SelectedIndex
                Dim t As ucTaskDisplay = m_TaskList(idx)
                m_TaskList.RemoveAt(idx)
                m_TaskList.Insert(idx + 1, t)
                lstTasks.SelectedIndex = idx + 1
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
