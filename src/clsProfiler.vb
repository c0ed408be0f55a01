Imports AutoIt
Imports Microsoft.Win32

''' <summary>
''' Hands command files to DVD Profiler: through HTTPJolie when the user turned it on and the ping
''' found it, else by starting DVD Profiler's program with the file. Either way the call returns at
''' once, and CommandFileExecuting tells when the run starts and ends.
''' </summary>
Public Class clsProfiler
  Public Const cWindowTitle As String = "DVD Profiler"
  ' Windows records an installed program's path here, as the key's default value.
  Private Const cAppPathKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\DVDPro.exe"

  Public Shared Event CommandFileExecuting(ByVal Running As Boolean)

  Public Shared ReadOnly Property ProgramPath As String
    Get
      Using Key As RegistryKey = If(Registry.CurrentUser.OpenSubKey(cAppPathKey), Registry.LocalMachine.OpenSubKey(cAppPathKey))
        Return CStr(Key.GetValue(""))
      End Using
    End Get
  End Property

  Public Shared Sub RunCommandFile(ByVal CommandFile As String)
    Try
      If clsSettings.UseHttpJolie AndAlso clsCommon.HTTPJolieAvailable Then
        ' clsJolie raises its own CommandFileExecuting.
        Dim Jolie As New clsJolie
        Jolie.RunCommandFile(CommandFile)
      Else
        Dim Proc As New Process
        Proc.StartInfo.FileName = ProgramPath
        Proc.StartInfo.Arguments = String.Format("""{0}""", CommandFile)
        Proc.EnableRaisingEvents = True
        AddHandler Proc.Exited, Sub() RaiseEvent CommandFileExecuting(False)
        RaiseEvent CommandFileExecuting(True)
        Proc.Start()
      End If
    Catch ex As Exception
      RaiseEvent CommandFileExecuting(False)
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the commands, one a line, to a new command file and runs it.
  ''' </summary>
  Public Shared Sub RunCommandFile(ByVal Commands As List(Of String))
    Dim CommandFile As String = IO.Path.GetTempFileName
    IO.File.WriteAllLines(CommandFile, Commands)
    RunCommandFile(CommandFile)
  End Sub

  Public Shared Sub RunCustom(ByVal Command As String)
    RunCommandFile(New List(Of String) From {Command})
  End Sub

  Public Shared Sub BringWindowToFront()
    AutoItX.WinActivate(cWindowTitle)
  End Sub

End Class
