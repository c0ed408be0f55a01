' Keeps the watched events in a shared dictionary keyed by ID and scans them on a five-second
' timer, handing each due event to clsExecutor and raising SentToExecutor. The timer exists only
' while the dictionary holds events: AddEvent creates it for the first event, and RemoveEvent
' discards it when the last one goes.
Imports System.Timers

Public Class clsScheduler

    Public Delegate Sub SentToExecutorEventHandler(ByVal [Event] As clsEvent)
    Public Shared Event SentToExecutor As SentToExecutorEventHandler
    Private Shared m_EventDict As New Dictionary(Of Guid, clsEvent)
    Private Shared WithEvents m_Timer As Timer

    Public Shared Sub AddEvent(ByVal [Event] As clsEvent)
        Try
            ' Dictionary.Add throws on a duplicate ID; the error is reported and the existing
            ' entry stays.
            m_EventDict.Add([Event].ID, [Event])
            If m_Timer Is Nothing Then
                StartTimer()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fires at most once per day per event. The date must equal NextEventDate, the hour and minute
    ''' must match EventTime, and LastDateRun must not already be today. With EventTime 14:30, ticks
    ''' at 14:30:02 and 14:30:07 both match, but the first sets LastDateRun, so the second is
    ''' skipped.
    ''' </summary>
    Private Shared Sub CheckEvent(ByVal evnt As clsEvent)
        Try
            Dim today As Date = Now

            If evnt.NextEventDate.Date = today.Date Then
                If CDate(today).Date <> evnt.LastDateRun Then
                    If evnt.EventTime.Hour = today.Hour Then
                        If evnt.EventTime.Minute = today.Minute Then
                            evnt.LastDateRun = today.Date
                            clsExecutor.AddEvent(evnt)
                            RaiseEvent SentToExecutor(evnt)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub m_Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles m_Timer.Elapsed
        Try
            m_Timer.Stop()
            For i As Integer = 0 To m_EventDict.Count - 1
                CheckEvent(m_EventDict.Values(i))
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        Finally
            ' Restarted after a failed scan too. RemoveEvent drops the timer when the last event goes
            ' during the scan.
            m_Timer?.Start()
        End Try
    End Sub

    Public Shared Sub RemoveEvent(ByVal ID As Guid)
        Try
            m_EventDict.Remove(ID)
            If m_EventDict.Count = 0 Then
                StopTimer()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub StartTimer()
        Try
            m_Timer = New Timer
            m_Timer.Interval = 5000
            m_Timer.Start()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Sub StopTimer()
        Try
            If m_Timer IsNot Nothing Then
                m_Timer.Stop()
                m_Timer = Nothing
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub UpdateEvent(ByVal [Event] As clsEvent)
        Try
            ' The indexer replaces the entry for this ID or adds it if absent; unlike AddEvent, it
            ' never starts the timer.
            m_EventDict([Event].ID) = [Event]
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
