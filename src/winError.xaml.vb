' Shows an error report for the exception given to the constructor. On load it fills in the
' program name, version, current time, operating system and a shortened exception text. The Email
' button packs these fields into a mailto link and opens it through the shell. The window closes
' afterwards whether or not that succeeded.
Imports System.Text
Imports System.Windows.Controls

Public Class winError
    Dim m_Ex As Exception

    Public Sub New(ex As Exception)

        ' This call is required by the designer.
        InitializeComponent()
        m_Ex = ex
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub btnOK_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded
        Dim app = My.Application.Info
        txtProgram.Text = app.ProductName
        txtVersion.Text = String.Format("{0}.{1}.{2}", app.Version.Major, app.Version.Minor, app.Version.Build)
        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        Dim s() As String = ErrorText.Split(vbCr)
        Dim sb As StringBuilder = New StringBuilder
        sb.Append(s(0))

        For Each sLine In s
            If sLine.Contains(".vb:") Then
                sb.Append(sLine)
            End If
        Next

        Return sb.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim Address As String = "support@scheduler.example"
            Dim Subject As String = String.Format("Error in {0}", txtProgram.Text)
            Dim Body As String
            ' Line feeds in the error text become the encoded CR LF pair, so the mail body keeps
            ' one line per kept stack frame.
            Body = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}", txtProgram.Text, txtVersion.Text, txtTime.Text, txtOS.Text, txtError.Text.Replace(vbLf, "%0D%0A"))
            System.Diagnostics.Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", Address, Subject, Body))

        Catch ex As Exception
            Windows.MessageBox.Show("Unable to create email")
        Finally
            ' Runs after a successful start and also after the failure message, so the window
            ' always closes.
            Me.Close()
        End Try
    End Sub
End Class
