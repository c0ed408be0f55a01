Imports System.Net
Imports Xunit

''' <summary>
''' About's update check. The version file is served on this machine: WebClient goes through the
''' default proxy, which the test points at its own server, so clsUpdate's address stays as it is.
''' </summary>
Public Class UpdateTests

  Private Const cUpdatePort As Integer = 47320
  Private Shared Asked As String
  ''' <summary>
  ''' Starts the server once, when the class is first used, so every case of the theory below shares
  ''' it. The background flag keeps it from holding the test process open.
  ''' </summary>
  Private Shared ReadOnly Server As Threading.Thread = ServeVersionFile()

  Private Shared Function ServeVersionFile() As Threading.Thread
    Dim Listener As New HttpListener
    ' The wildcard host is needed because a request sent through a proxy names the update server's
    ' host, not this machine's.
    Listener.Prefixes.Add("http://*:" & cUpdatePort & "/")
    Listener.Start()
    Dim Serving As New Threading.Thread(Sub()
                                          Do
                                            Dim Context As HttpListenerContext = Listener.GetContext
                                            Asked = Context.Request.Url.Host & Context.Request.Url.AbsolutePath
                                            Dim Body As Byte() = Text.Encoding.ASCII.GetBytes("Other 9.0.0" & vbLf & "CybeTo 1.10.0" & vbLf)
                                            Context.Response.OutputStream.Write(Body, 0, Body.Length)
                                            Context.Response.Close()
                                          Loop
                                        End Sub) With {.IsBackground = True}
    Serving.Start()
    Return Serving
  End Function

  ''' <summary>
  ''' For version 1.9.5 against a listed 1.10.0, an update is only offered if the version parts
  ''' compare as numbers, not as text.
  ''' </summary>
  <Theory>
  <InlineData("CybeTo", "1.9.5", "1.10.0")>
  <InlineData("CybeTo", "1.10.0", "")>
  <InlineData("CybeTo", "1.10.1", "")>
  <InlineData("Unlisted", "1.0.0", "")>
  Public Sub OnlyANewerListedVersionIsOffered(ByVal ProgName As String, ByVal Current As String, ByVal Expected As String)
    Dim OldProxy As IWebProxy = WebRequest.DefaultWebProxy
    WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & cUpdatePort & "/")
    ' Cleared so that a value left by an earlier case can't pass the second assertion.
    Asked = Nothing
    Try
      Assert.Equal(Expected, clsUpdate.CheckUpdate(ProgName, Current))
      Assert.Equal("updates.example/Versions.txt", Asked)
    Finally
      ' Restores the proxy so that later tests don't reach this server.
      WebRequest.DefaultWebProxy = OldProxy
    End Try
  End Sub

End Class
