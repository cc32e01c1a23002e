''' <summary>
''' The program's join to the server: logs in over HTTP and hands out the Innovator over that
''' connection.
''' </summary>
Public Class Connection

    Private ReadOnly _serverConnection As Aras.IOM.HttpServerConnection

    Sub New(url As String, database As String, user As String, password As String)
        _serverConnection = Aras.IOM.IomFactory.CreateHttpServerConnection(url, database, user, password)
    End Sub

    ''' <summary>
    ''' Logs in and says whether the login succeeded.
    ''' </summary>
    Public Function Connect() As Boolean
        Return Not _serverConnection.Login().isError
    End Function

    Public Function GetInnovator() As Aras.IOM.Innovator
        Return New Aras.IOM.Innovator(_serverConnection)
    End Function

End Class
