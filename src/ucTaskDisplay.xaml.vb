' Shows one task: on load it selects the combo box entry given by the task's type and shows its
' description, or hides the description box and its label when the description is blank. The
' Delete and Edit buttons do no work here; they raise events carrying the task so the hosting
' window decides what happens. The Run button calls the task's own Run.
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for ucTaskDisplay.xaml
''' </summary>
Partial Public Class ucTaskDisplay
    Inherits System.Windows.Controls.UserControl
    Public Delegate Sub DeleteTaskEventHandler(Task As clsTask)
    Public Event DeleteTask As DeleteTaskEventHandler
    Public Delegate Sub EditTaskEventHandler(Task As clsTask)
    Public Event EditTask As EditTaskEventHandler
    Public Task As clsTask

    ''' <summary>
    ''' The task has to arrive through this constructor, because the Loaded handler reads it and the
    ''' button handlers pass it on.
    ''' </summary>
    Public Sub New(Task As clsTask)
        ' This call is required by the designer.
        InitializeComponent()
        Me.Task = Task
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnDelete.Click
        RaiseEvent DeleteTask(Task)
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnEdit.Click
        RaiseEvent EditTask(Task)
    End Sub

    Private Sub ucTaskDisplay_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The TaskType value is used directly as a position in cboTaskType, so its values must
            ' line up with the order of the combo box items.
            cboTaskType.SelectedIndex = Task.TaskType
            ' A description made only of whitespace counts as blank.
            If Task.TaskDescription.Trim <> String.Empty Then
                txtTaskDesc.Text = Task.TaskDescription
            Else
                txtTaskDesc.Visibility = Windows.Visibility.Collapsed
                txtTaskLabel.Visibility = Windows.Visibility.Collapsed
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnRun_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnRun.Click
        Task.Run()
    End Sub
End Class
