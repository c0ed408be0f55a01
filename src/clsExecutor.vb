Imports System.Timers

Public Class clsExecutor
    Private Shared m_EventList As New List(Of clsEvent)
    Private Shared WithEvents timer As Timers.Timer

    Public Shared Sub AddEvent(ByVal [Event] As clsEvent)
        Try
            m_EventList.Add([Event])
            If timer Is Nothing Then
                timer = New Timers.Timer
                timer.Interval = 5000
                timer.Start()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timer.Elapsed
        Try
            Dim o As clsEvent = m_EventList(0)
            m_EventList.RemoveAt(0)
            ' The timer is stopped while the event runs, so a long Run never overlaps the next
            ' tick. Events run one per 5-second tick in the order they were added.
            timer.Stop()
            o.Run()
            If m_EventList.Count = 0 Then
                ' Clearing the timer lets the next AddEvent create and start a new one.
                timer = Nothing
            Else
                timer.Start()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
