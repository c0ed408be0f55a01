Imports System.IO
Imports System.Windows.Controls

Public Class winAbout

    Private Sub btnOK_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(sender As Object, e As Windows.Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            System.Diagnostics.Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            ' Marking the event handled tells WPF the navigation request has already been dealt
            ' with here.
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Dim fi = New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            txtProgram.Text = My.Application.Info.ProductName
            With My.Application.Info.Version
                ' The date is the executable file's last write time, not a build stamp, so version
                ' 2.3.41 shows as "Version 2.3.41" followed by that short date.
                txtVersion.Text = String.Format("Version {0}.{1}.{2} {3}", .Major, .Minor, .Build, fi.LastWriteTime.ToShortDateString)
            End With
            txtCopyright.Text = My.Application.Info.Copyright

            Dim newversion As String = clsUpdate.CheckUpdate()
            ' An empty result means no newer version was reported, so the "current" border is
            ' shown; otherwise the returned version number is shown.
            If newversion = String.Empty Then
                brdCurrent.Visibility = Windows.Visibility.Visible
            Else
                brdNewVersion.Visibility = Windows.Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", newversion)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
