''' <summary>
''' Holds one scheduled event's settings and its ordered task list, and gives each instance a new
''' Guid. Run executes the tasks in list order and keeps going after a task returns Failure. It
''' reports Failure if any task failed. An exception stops the remaining tasks, shows the error
''' dialog and also returns Failure.
''' </summary>
Public Class clsEvent

#Region "Constructors"
  Public Sub New()
  End Sub
#End Region

#Region "Properties"
  Public Property Enabled As Boolean = True

  Public Property RepeatType() As clsCommon.eRepeatType = clsCommon.eRepeatType.Undefined

  Public Property RepeatOccurence() As Integer = 1

  Public Property EventTime() As DateTime

  Public Property NextEventDate() As DateTime

  Public Property EventName() As String

  Public Property Tasks() As New List(Of clsTask)

  Public Property ID() As Guid = System.Guid.NewGuid

  Public Property LastDateRun() As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)
#End Region

#Region "Methods"
  Public Function Run() As clsCommon.eReturnCode
    Dim RetVal As clsCommon.eReturnCode = clsCommon.eReturnCode.Success

    Try
      For Each task In Tasks
        If task.Run = clsCommon.eReturnCode.Failure Then
          RetVal = clsCommon.eReturnCode.Failure
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
      RetVal = clsCommon.eReturnCode.Failure
    End Try

    Return RetVal
  End Function
#End Region

End Class
