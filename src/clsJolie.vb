' Talks to a server at the address and port held in clsSettings. A command in query-string form is
' written as one line, and the reply is read back as text and parsed from JSON into TCPResult.
' Ping requires an OK description and version 1.12 or newer, and stores the outcome in
' clsCommon.HTTPJolieAvailable. RunCommandFile sends a run request on a pool thread with a far
' longer wait, raising CommandFileExecuting around it. GetResponse closes the connection after
' each exchange, so each later call reconnects.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

Public Class clsJolie
    ''' <summary>
    ''' Also serves as a sentinel: GetResponse returns this exact text on timeout, and callers
    ''' compare replies against it.
    ''' </summary>
    Const cErrTimeout As String = "HTTPJolie response timed out"
    Private m_TcpClient As TcpClient
    Private m_StartCommandFile As DateTime

    Public Shared Event Message(ByVal Text As String)
    Public Shared Event CommandFileExecuting(ByVal Running As Boolean)

    Public Shared Function Ping() As Boolean
        Dim MinimumVersion As New Version("1.12")
        Dim Available As Boolean = False
        Try
            Dim oJolie As New clsJolie
            Dim JoliesResponse As String = oJolie.GetResponse("?cmd=""ping""&raw=""false""")
            ' An empty reply, as when the connection cannot be opened, leaves Available False
            ' without raising Message.
            If JoliesResponse = cErrTimeout Then
                clsLogger.Log(cErrTimeout)
                RaiseEvent Message(cErrTimeout)
            ElseIf JoliesResponse <> String.Empty Then
                Dim Result As TCPResult = JsonConvert.DeserializeObject(Of TCPResult)(JoliesResponse)
                ' Version.Parse throws on a missing or malformed version; the exception skips the
                ' assignment below, so the shared flag keeps its earlier value while False is
                ' returned.
                Dim JoliesVersion As Version = Version.Parse(Result.Version)
                Available = (Result.Description = "OK")
                If Available AndAlso JoliesVersion < MinimumVersion Then
                    clsLogger.Log("HTTPJolie integration not avaliable!" & vbNewLine &
                        $"Minimum HTTPJolie version required is {MinimumVersion}." & vbNewLine &
                        $"HTTPJolie version found is {JoliesVersion}." & vbNewLine &
                        "CybeTo will run without HTTPJolie support.")
                    Available = False
                End If
            End If
            clsCommon.HTTPJolieAvailable = Available
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Available
    End Function

    Private Function GetResponse(ByVal Command As String) As String
        Return GetResponse(Command, 10, 100)
    End Function

    Private Function GetResponse(ByVal Command As String, ByVal MaxTries As Integer, ByVal TimeoutLength As Integer) As String
        Dim Response As String = ""
        Try
            'Create client connection
            If m_TcpClient Is Nothing Then
                Try
                    m_TcpClient = New TcpClient(clsSettings.IPAddress, clsSettings.PortNum)
                    m_TcpClient.ReceiveTimeout = 1200
                Catch ex As Exception
                    If m_TcpClient IsNot Nothing Then
                        m_TcpClient.Close()
                    End If
                    Return Response
                End Try
            End If
            ' After the Close at the end of a previous call, the client reports that it is not
            ' connected, so a fresh connection is opened here.
            If Not m_TcpClient.Connected Then
                m_TcpClient.Close()
                m_TcpClient = New TcpClient(clsSettings.IPAddress, clsSettings.PortNum)
                m_TcpClient.ReceiveTimeout = 1200
            End If
            Try
                Dim oWriter As New StreamWriter(m_TcpClient.GetStream)
                Dim oReader As New StreamReader(m_TcpClient.GetStream)

                oReader.DiscardBufferedData()
                oWriter.AutoFlush = True
                oWriter.WriteLine(Command)
                Try
                    Dim Loops As Integer = 0
                    ' Polls until data arrives or MaxTries waits of TimeoutLength milliseconds
                    ' have passed; a Peek that throws is ignored and counts as a try.
                    Do While Loops < MaxTries
                        Try
                            If oReader.Peek >= 0 Then Exit Do
                        Catch ex As Exception

                        End Try
                        Thread.Sleep(TimeoutLength)
                        Loops += 1
                    Loop
                    ' When data is present, characters are read while Peek reports more, then one
                    ' further ReadLine is appended with a newline. If that read fails, for example
                    ' after the 1200 ms receive timeout, the text already read is kept.
                    If oReader.Peek >= 0 Then
                        Dim sb As New StringBuilder
                        Do While oReader.Peek >= 0
                            sb.Append(ChrW(oReader.Read))
                        Loop
                        Response = sb.ToString
                        Try
                            Response &= oReader.ReadLine & vbNewLine
                        Catch ex As Exception

                        End Try
                    Else
                        ' With no data after polling, a final blocking ReadLine runs, limited by
                        ' the receive timeout; an empty line becomes the timeout text.
                        Response = oReader.ReadLine
                        If String.IsNullOrEmpty(Response) And (Loops >= MaxTries) Then Response = cErrTimeout
                    End If
                    oWriter.Close()
                    oReader.Close()
                Catch ex As Exception
                    ' Any failure during the exchange is reported as a timeout instead of through
                    ' the error window.
                    Response = cErrTimeout
                End Try
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        If m_TcpClient IsNot Nothing Then m_TcpClient.Close()
        Return Response
    End Function

    Public Async Sub RunCommandFile(ByVal CommandFile As String)
        RaiseEvent CommandFileExecuting(True)
        Try
            Await Task.Run(Sub()
                               Dim Command As String = String.Format("?cmd=""run""&file=""{0}""", CommandFile)
                               ' 450 checks spaced 2000 ms apart allow up to 900 seconds of
                               ' waiting before the final read; Task.Run keeps this off the
                               ' caller's thread.
                               Dim Response As String = GetResponse(Command, 450, 2000)
                               If Response = cErrTimeout Then
                                   clsLogger.Log(cErrTimeout)
                                   RaiseEvent Message(cErrTimeout)
                                   Exit Sub
                               End If
                               Dim Result As TCPResult = JsonConvert.DeserializeObject(Of TCPResult)(Response)
                               If Result.Description <> "OK" Then
                                   clsLogger.Log(Result.Description)
                                   RaiseEvent Message(Result.Description)
                               End If
                           End Sub)
            ' Reached once the task finishes, including after the timeout return inside it.
            RaiseEvent CommandFileExecuting(False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


End Class

''' <summary>
''' Fields are filled by name from the JSON reply and default to empty strings; this file reads only
''' Description and Version.
''' </summary>
Public Class TCPResult
    Public RequestUrl As String = ""
    Public HTTPResult As String = ""
    Public Description As String = ""
    Public Elevated As String = ""
    Public Version As String = ""
    Public RawData As String = ""
End Class
