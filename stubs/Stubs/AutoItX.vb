' Stand-in for AutoIt's AutoItX (not served by NuGet), with only the calls CybeTo makes. The window
' calls do the real work on X11 through xdotool, so they see the real windows of the display that
' DISPLAY names. A window matches when its whole title equals the title given.
Namespace AutoIt

  Public Class AutoItX

    Public Shared Sub Sleep(ByVal Milliseconds As Integer)
      Threading.Thread.Sleep(Milliseconds)
    End Sub

    ''' <summary>
    ''' 1 when a window has the title, else 0.
    ''' </summary>
    Public Shared Function WinExists(ByVal Title As String, Optional ByVal Text As String = "") As Integer
      Return If(FindWindow(Title) = String.Empty, 0, 1)
    End Function

    ''' <summary>
    ''' Waits until a window has the title: 1 when it does, 0 when Timeout seconds pass first. A
    ''' Timeout of 0 waits without limit.
    ''' </summary>
    Public Shared Function WinWait(ByVal Title As String, Optional ByVal Text As String = "", Optional ByVal Timeout As Integer = 0) As Integer
      Return WaitFor(Title, True, Timeout)
    End Function

    ''' <summary>
    ''' Waits until no window has the title: 1 when none has, 0 when Timeout seconds pass first. A
    ''' Timeout of 0 waits without limit.
    ''' </summary>
    Public Shared Function WinWaitClose(ByVal Title As String, Optional ByVal Text As String = "", Optional ByVal Timeout As Integer = 0) As Integer
      Return WaitFor(Title, False, Timeout)
    End Function

    ''' <summary>
    ''' Raises the window and gives it the focus: 1 when a window has the title, else 0.
    ''' </summary>
    Public Shared Function WinActivate(ByVal Title As String, Optional ByVal Text As String = "") As Integer
      Dim Window As String = FindWindow(Title)
      If Window = String.Empty Then Return 0
      XDoTool(String.Format("windowraise {0} windowfocus {0}", Window))
      Return 1
    End Function

    ''' <summary>
    ''' Closes the window's program on the display: 1 when a window has the title, else 0.
    ''' </summary>
    Public Shared Function WinClose(ByVal Title As String, Optional ByVal Text As String = "") As Integer
      Dim Window As String = FindWindow(Title)
      If Window = String.Empty Then Return 0
      XDoTool(String.Format("windowkill {0}", Window))
      Return 1
    End Function

    Private Shared Function WaitFor(ByVal Title As String, ByVal Open As Boolean, ByVal Timeout As Integer) As Integer
      Dim Watch As Stopwatch = Stopwatch.StartNew
      Do
        If (FindWindow(Title) <> String.Empty) = Open Then Return 1
        If Timeout > 0 AndAlso Watch.Elapsed.TotalSeconds >= Timeout Then Return 0
        Threading.Thread.Sleep(250)
      Loop
    End Function

    ''' <summary>
    ''' The id of the first window whose title is the whole title given, or an empty string.
    ''' </summary>
    Private Shared Function FindWindow(ByVal Title As String) As String
      Dim Pattern As String = "^" & Text.RegularExpressions.Regex.Escape(Title) & "$"
      Dim Found As String = XDoTool(String.Format("search --name ""{0}""", Pattern.Replace("""", "\""")))
      Return Found.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault
    End Function

    Private Shared Function XDoTool(ByVal Arguments As String) As String
      Dim Info As New ProcessStartInfo("xdotool", Arguments)
      Info.UseShellExecute = False
      Info.RedirectStandardOutput = True
      Info.RedirectStandardError = True
      Using Proc As Process = Process.Start(Info)
        Dim Output As String = Proc.StandardOutput.ReadToEnd
        Proc.WaitForExit()
        Return Output
      End Using
    End Function

  End Class

End Namespace
