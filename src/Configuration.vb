Imports System.Configuration
''' <summary>
''' The program's settings, read from the appSettings of its App.config
''' (ArasDeveloperTool.exe.config beside the program).
''' </summary>
Public Class Configuration

    Private Const LOG_ENABLED As String = "LogEnabled"

    Public ReadOnly Property IsLogEnabled As Boolean

    Sub New()
        ' A missing or unreadable value leaves logging off.
        Boolean.TryParse(ConfigurationManager.AppSettings(LOG_ENABLED), _IsLogEnabled)
    End Sub

    Public Overrides Function ToString() As String
        Return LOG_ENABLED & ": " & Me.IsLogEnabled
    End Function

End Class
