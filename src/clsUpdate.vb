' Checks a remote text list of program versions. It returns the listed version when that version
' is numerically newer than the running one, and an empty string otherwise, including when the
' network or the list is unavailable. Each check rebuilds the shared dictionary through
' BuildDictionary before NewExists reads it, so NewExists depends on that order. The parameterless
' and assembly overloads only derive a name and a three-part version, then call the main overload.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation

Public Class clsUpdate

#Region "Constants"
  Private Const VersionFile As String = "http://updates.example/Versions.txt"
#End Region

#Region "Class Level Declarations"
  ' ReSharper disable once InconsistentNaming
  Private Shared dict As Dictionary(Of String, String)
#End Region

  Public Shared Function CheckUpdate(ByVal ProgName As String, ByVal CurrentVersion As String) As String
    Try
      If Not NetworkInterface.GetIsNetworkAvailable Then Return String.Empty
      If Not BuildDictionary() Then Return String.Empty
      If Not dict.ContainsKey(ProgName) Then Return String.Empty
      ' An exact string match means no update; text that differs but is numerically equal is
      ' caught later by NewExists.
      If dict(ProgName) = CurrentVersion Then Return String.Empty

      Dim NewVersion As String = dict(ProgName)

      If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty

      Return NewVersion

    Catch ex As Exception
      clsError.ShowError(ex)
      Return String.Empty
    End Try
  End Function

  Public Shared Function CheckUpdate(ByVal assembly As Reflection.Assembly) As String
    Dim s As String() = assembly.FullName.Split(","c)
    Dim Progname As String = s(0)
    Dim t As String() = s(1).Split("="c)(1).Split("."c)
    Dim Version As String = String.Join(".", t(0), t(1), t(2))

    Return clsUpdate.CheckUpdate(Progname, Version)
  End Function

  Public Shared Function CheckUpdate() As String
    Dim ver As Version = My.Application.Info.Version
    Dim Version As String = String.Format("{0}.{1}.{2}", ver.Major, ver.Minor, ver.Build)

    Return CheckUpdate(My.Application.Info.ProductName, Version)
  End Function

  Private Shared Function BuildDictionary() As Boolean
    Dim RetVal As Boolean = False

    Try
      dict = New Dictionary(Of String, String)

      Dim wc As New WebClient()
      Dim stream As Stream
      Try
        wc.Headers.Add("User-Agent: Other")
        stream = wc.OpenRead(VersionFile)
      Catch ex As Exception
        ' A failed download returns False quietly, so CheckUpdate returns an empty string without
        ' showing a dialog.
        Return False
      End Try

      Dim reader As New StreamReader(stream)

      Do While reader.Peek >= 0
        ' Split with no arguments breaks on whitespace. Only lines holding exactly a name and a
        ' version are kept, and RetVal becomes True once any line is stored. A repeated name makes
        ' Add throw, which ends the read.
        Dim s() As String = reader.ReadLine.Split()
        If s.Count = 2 Then
          dict.Add(s(0), s(1))
          RetVal = True
        End If
      Loop
      reader.Close()
      wc.Dispose()

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    Return RetVal
  End Function

  Private Shared Function NewExists(ByVal ProgName As String, ByVal CurrentVersion As String) As Boolean
    Try
      Dim CurVersion As String() = CurrentVersion.Split(".")
      Dim NewVersion As String() = dict(ProgName).Split(".")

      ' Parts are compared as integers, major first. Current 1.2.3 against listed 1.10.0 returns
      ' True at the minor step, where a string comparison would not. When all three parts are
      ' equal, the comparison falls through to False.
      If CInt(CurVersion(0)) > CInt(NewVersion(0)) Then
        Return False
      ElseIf CInt(CurVersion(0)) < CInt(NewVersion(0)) Then
        Return True
      End If

      If CInt(CurVersion(1)) > CInt(NewVersion(1)) Then
        Return False
      ElseIf CInt(CurVersion(1)) < CInt(NewVersion(1)) Then
        Return True
      End If

      If CInt(CurVersion(2)) > CInt(NewVersion(2)) Then
        Return False
      ElseIf CInt(CurVersion(2)) < CInt(NewVersion(2)) Then
        Return True
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Return False
  End Function

End Class
