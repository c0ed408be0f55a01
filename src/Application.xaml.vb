' Sets clsCommon.RunMinimized when any startup argument equals "minimized", ignoring case.
Imports System.Windows

Partial Public Class Application

  Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
    For Each s As String In e.Args
      If s.ToLower = "minimized" Then clsCommon.RunMinimized = True
    Next
  End Sub


End Class
