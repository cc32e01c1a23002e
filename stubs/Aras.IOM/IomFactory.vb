' Stand-in for the Aras Innovator server and its IOM client library (see the README): the
' server is an XML store in a local folder.
Public Class IomFactory

    ''' <summary>
    ''' url is the folder that holds the store; database names the store file database.xml in it.
    ''' </summary>
    Public Shared Function CreateHttpServerConnection(url As String, database As String, user As String, password As String) As HttpServerConnection
        Return New HttpServerConnection(url, database, user, password)
    End Function

End Class
