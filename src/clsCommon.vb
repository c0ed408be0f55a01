' Holds definitions shared across the program: enums for result codes, repeat schedules and task
' kinds, shared flags and a data path, and a helper that turns an elapsed TimeSpan into readable
' text.
Imports System.Text

Public Class clsCommon
    Public Enum eReturnCode
        Success = 0
        Failure = 1
    End Enum

    Public Enum eRepeatType
        Undefined = -1
        Once = 0
        Daily = 1
        Weekly = 2
        Monthly = 3
        OnDemand = 4 ' Manual
    End Enum

    Public Enum eTaskType
        Undefined = -1
        CommandFile = 0
        Upload = 1
        Backup = 2
        Executable = 3
        Custom = 4
        ExitProfiler = 6
        Sleep = 7
        Export = 8
        Repair = 9
    End Enum

    ''' <summary>
    ''' Starts False and is written by clsJolie.Ping after each check that finishes without an
    ''' exception.
    ''' </summary>
    Public Shared HTTPJolieAvailable As Boolean = False
    Public Shared RunMinimized As Boolean
    Public Shared DataPath As String

    Public Shared Function FormatElapsed(ByVal Elapsed As TimeSpan) As String
        Try
            Dim sb As New StringBuilder
            ' Hours and days are counted in the minutes. For example, 1 h 2 min 3 s gives
            ' "62 minutes and 3 seconds".
            Select Case Int(Elapsed.TotalMinutes)
                Case 0
                Case 1
                    sb.Append("1 minute and ")
                Case Else
                    sb.Append(String.Format("{0} minutes and ", Int(Elapsed.TotalMinutes)))
            End Select
            ' Seconds is the 0 to 59 part of the span, with fractions dropped. For 90.7 seconds,
            ' TotalMinutes is about 1.51, giving "1 minute and 30 seconds".
            Select Case Elapsed.Seconds
                Case 0
                    sb.Append("less than a second!")
                Case 1
                    sb.Append("1 second")
                Case Else
                    sb.Append(String.Format("{0} seconds", Elapsed.Seconds))
            End Select
            Return sb.ToString
        Catch ex As Exception
            ' On failure, the error is shown and an empty string is returned.
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function
End Class
