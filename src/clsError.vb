' Shows any exception in a modal winError dialog until closed.
Imports GSYDialogs

Public Class clsError

  Public Shared Sub ShowError(ByVal ex As Exception)
    Dim win As New winError(ex)
    win.ShowDialog()
  End Sub

End Class
