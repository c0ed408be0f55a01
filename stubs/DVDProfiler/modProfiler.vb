' Stand-in for DVD Profiler with its HTTPJolie plug-in: a host program, not rebuilt here. It does
' only what CybeTo asks of it:
' - a main window titled "DVD Profiler" (started with no command file);
' - runs the commands of a command file given on its command line, then ends;
' - with /port=N, serves HTTPJolie's ping and run at port N on all of this machine's addresses
'   (127.0.0.1 and its own): one line in, the JSON of CybeTo's TCPResult back;
' - "DVDProfilerOnlineSync Upload" shows the "Synchronize with DVD Profiler Online" window for a
'   moment; "BackupAll" writes its collection file to the file named; "ExportCollectionXML"
'   writes a category of it as XML to the file named;
' - records each command it ran in Commands.txt beside the program;
' - records its own path where Windows records an installed program (its App Paths entry).
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Newtonsoft.Json

Module modProfiler
  Private Const cVersion As String = "1.12"
  Private ReadOnly m_Folder As String = AppDomain.CurrentDomain.BaseDirectory
  Private m_MainWindow As Form

  Sub Main(ByVal Args As String())
    Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\DVDPro.exe")
      Key.SetValue("", Reflection.Assembly.GetEntryAssembly.Location)
    End Using

    Dim Port As Integer = 0
    Dim CommandFile As String = Nothing
    For Each Arg As String In Args
      If Arg.StartsWith("/port=") Then Port = CInt(Arg.Substring(6)) Else CommandFile = Arg
    Next
    If CommandFile IsNot Nothing Then
      RunCommandFile(CommandFile)
      Exit Sub
    End If

    m_MainWindow = New Form With {.Text = "DVD Profiler"}
    If Port > 0 Then
      Dim Listener As New TcpListener(IPAddress.Any, Port)
      Listener.Start()
      Dim Server As New Threading.Thread(Sub() Serve(Listener)) With {.IsBackground = True}
      Server.Start()
    End If
    Application.Run(m_MainWindow)
  End Sub

  ''' <summary>
  ''' HTTPJolie: each connection sends one request line, such as ?cmd="run"&amp;file="C:\a.txt",
  ''' and gets one JSON line back.
  ''' </summary>
  Private Sub Serve(ByVal Listener As TcpListener)
    Do
      Using Client As TcpClient = Listener.AcceptTcpClient
        Dim Stream As NetworkStream = Client.GetStream
        Dim Request As String = New IO.StreamReader(Stream).ReadLine
        Dim Values As New Dictionary(Of String, String)
        For Each Pair As Match In Regex.Matches(If(Request, ""), "(\w+)=""([^""]*)""")
          Values(Pair.Groups(1).Value) = Pair.Groups(2).Value
        Next
        Dim Description As String = "OK"
        Try
          Select Case If(Values.ContainsKey("cmd"), Values("cmd"), "")
            Case "ping"
            Case "run"
              If IO.File.Exists(Values("file")) Then
                RunCommandFile(Values("file"))
              Else
                Description = String.Format("Command file {0} not found", Values("file"))
              End If
            Case Else
              Description = String.Format("Unknown request {0}", Request)
          End Select
        Catch ex As Exception
          Description = ex.Message
        End Try
        Dim Reply As String = JsonConvert.SerializeObject(New With {.RequestUrl = Request, .HTTPResult = "200", .Description = Description, .Version = cVersion})
        Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Reply & vbLf)
        Stream.Write(Bytes, 0, Bytes.Length)
      End Using
    Loop
  End Sub

  Private Sub RunCommandFile(ByVal CommandFile As String)
    For Each Command As String In IO.File.ReadAllLines(CommandFile)
      If Command.Trim <> String.Empty Then RunCommand(Command.Trim)
    Next
  End Sub

  Private Sub RunCommand(ByVal Command As String)
    ' The file a command names stands in quotes; what follows it is the command's options.
    Dim Target As Match = Regex.Match(Command, """([^""]*)""")
    Dim Options As String = Command.Substring(Target.Index + Target.Length).Trim
    Dim Collection As String = IO.Path.Combine(m_Folder, "Collection.xml")
    Select Case Command.Split(" "c)(0)
      Case "DVDProfilerOnlineSync"
        ShowSyncWindow()
      Case "BackupAll"
        IO.File.Copy(Collection, Target.Groups(1).Value, True)
      Case "ExportCollectionXML"
        Dim Doc As XDocument = XDocument.Load(Collection)
        ' The stand-in has no filter or selection, so those take the whole collection.
        Doc.Root.Elements("DVD").Where(Function(DVD) Not (Options = "All" OrElse Options = "(Filtered)" OrElse Options = "(Selected)" OrElse
                                                           (Options = "(Flagged)" AndAlso DVD.@Flagged = "True") OrElse
                                                           DVD.@Category = Options)).Remove()
        Doc.Save(Target.Groups(1).Value)
    End Select
    IO.File.AppendAllText(IO.Path.Combine(m_Folder, "Commands.txt"), Command & Environment.NewLine)
  End Sub

  Private Sub ShowSyncWindow()
    Dim Show As MethodInvoker = Sub()
                                  Using Sync As New Form With {.Text = "Synchronize with DVD Profiler Online"}
                                    Dim Wait As New Timer With {.Interval = 3000}
                                    AddHandler Wait.Tick, Sub() Sync.Close()
                                    Wait.Start()
                                    Sync.ShowDialog()
                                    Wait.Dispose()
                                  End Using
                                End Sub
    ' Windows belong to the main window's thread when HTTPJolie's thread runs the command.
    If m_MainWindow IsNot Nothing Then m_MainWindow.Invoke(Show) Else Show()
  End Sub
End Module
