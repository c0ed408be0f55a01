' Stand-in for GsyDialogs' FolderDialog (not served by NuGet), on Windows Forms'
' FolderBrowserDialog, with only the members CybeTo uses.
Namespace GsyDialogs

  Public Class FolderDialog

    Public Property InitialFolder As String
    Public Property AllowCreate As Boolean
    Public Property Description As String
    Public Property SelectedFolder As String

    Public Function ShowDialog() As Boolean
      Using dlg As New System.Windows.Forms.FolderBrowserDialog
        dlg.SelectedPath = InitialFolder
        dlg.ShowNewFolderButton = AllowCreate
        dlg.Description = Description
        If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
        SelectedFolder = dlg.SelectedPath.TrimEnd("\"c)
        Return True
      End Using
    End Function

  End Class

End Namespace
