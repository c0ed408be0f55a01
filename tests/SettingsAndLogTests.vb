Imports System.IO
Imports Xunit

Public Class SettingsAndLogTests

  <Fact>
  Public Sub SavedSettingsAreReadBackByLoad()
    ' Each value is changed after Save, so Load passes only by reading the stored values again,
    ' not the ones in memory.
    clsSettings.BackupPath = "/backups/"
    clsSettings.Advanced = "True"
    clsSettings.PortNum = 4321
    clsSettings.UseHttpJolie = True
    clsSettings.Save()
    clsSettings.BackupPath = "changed"
    clsSettings.Advanced = "False"
    clsSettings.PortNum = 1
    clsSettings.UseHttpJolie = False
    clsSettings.Load()
    Assert.Equal("/backups/", clsSettings.BackupPath)
    Assert.Equal("True", clsSettings.Advanced)
    Assert.Equal(4321, clsSettings.PortNum)
    Assert.True(clsSettings.UseHttpJolie)
  End Sub

  <Fact>
  Public Sub LogLinesLandInTheFolderInitLogWasGiven()
    ' InitLog creates the folder when it is missing.
    Dim Folder As String = Path.Combine(TestFolder, "logs")
    clsLogger.InitLog(Folder)
    clsLogger.Log("first step")
    clsLogger.Log("second step")
    Dim Lines As String() = File.ReadAllLines(Path.Combine(Folder, "CybeTo.log"))
    Assert.Equal(2, Lines.Length)
    ' Each line opens with the short date and ends with the text logged.
    Assert.StartsWith(Now.ToShortDateString, Lines(0))
    Assert.EndsWith("first step", Lines(0))
    Assert.EndsWith("second step", Lines(1))
  End Sub

  ''' <summary>
  ''' Minutes are not carried into hours: 3723 seconds is 62 minutes and 3 seconds, and 61 takes the
  ''' singular for both.
  ''' </summary>
  <Theory>
  <InlineData(0, "less than a second!")>
  <InlineData(61, "1 minute and 1 second")>
  <InlineData(3723, "62 minutes and 3 seconds")>
  Public Sub ElapsedTimeInTheLogIsInMinutesAndSeconds(ByVal Seconds As Integer, ByVal Expected As String)
    Assert.Equal(Expected, clsCommon.FormatElapsed(TimeSpan.FromSeconds(Seconds)))
  End Sub

End Class
