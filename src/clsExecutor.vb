Imports System.Timers

Public Class clsExecutor
    Private Shared m_EventList As New List(Of clsEvent)
    Private Shared WithEvents timer As Timers.Timer

    Public Shared Sub AddEvent(ByVal [Event] As clsEvent)
        Try
            ' The scheduler adds from its timer's thread while this timer's thread takes events, so
            ' both hold the list's lock.
            SyncLock m_EventList
                m_EventList.Add([Event])
                If timer Is Nothing Then
                    timer = New Timers.Timer
                    timer.Interval = 5000
                    timer.Start()
                End If
            End SyncLock
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timer.Elapsed
        Try
            Dim o As clsEvent
            SyncLock m_EventList
                o = m_EventList(0)
                m_EventList.RemoveAt(0)
            End SyncLock
            ' The timer is stopped while the event runs, so a long Run never overlaps the next
            ' tick. Events run one per 5-second tick in the order they were added.
            timer.Stop()
            o.Run()
        Catch ex As Exception
            clsError.ShowError(ex)
        Finally
            ' Also after a failed run (the error window cannot open on this thread), so the events
            ' after it still run.
            SyncLock m_EventList
                If m_EventList.Count = 0 Then
                    ' Clearing the timer lets the next AddEvent create and start a new one.
                    timer = Nothing
                Else
                    timer.Start()
                End If
            End SyncLock
        End Try
    End Sub

End Class
