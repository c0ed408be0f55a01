''' <summary>
''' The user's settings. Load reads them from My.Settings at start and Save writes them back, so
''' they are kept between runs.
''' </summary>
Public Class clsSettings
    Public Shared MinimizeToSystray As Boolean
    Public Shared BackupPath As String
    Public Shared ExportPath As String
    ''' <summary>
    ''' Text, "True" or "False": winSettings stores it with CStr and reads it with CBool.
    ''' </summary>
    Public Shared Advanced As String
    Public Shared Autostart As Boolean
    Public Shared UseHttpJolie As Boolean
    Public Shared IPAddress As String
    Public Shared PortNum As Integer
    Public Shared UseLocalIP As Boolean

    Public Shared Sub Load()
        Try
            With My.Settings
                ' Reload reads the stored values again, in place of any held in memory.
                .Reload()
                MinimizeToSystray = .MinimizeToSystray
                BackupPath = .BackupPath
                ExportPath = .ExportPath
                Advanced = .Advanced
                Autostart = .Autostart
                UseHttpJolie = .UseHttpJolie
                IPAddress = .IPAddress
                PortNum = .PortNum
                UseLocalIP = .UseLocalIP
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub Save()
        Try
            With My.Settings
                .MinimizeToSystray = MinimizeToSystray
                .BackupPath = BackupPath
                .ExportPath = ExportPath
                .Advanced = Advanced
                .Autostart = Autostart
                .UseHttpJolie = UseHttpJolie
                .IPAddress = IPAddress
                .PortNum = PortNum
                .UseLocalIP = UseLocalIP
                .Save()
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
