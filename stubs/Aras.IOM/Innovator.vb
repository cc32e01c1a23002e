' Stand-in for the Aras Innovator server and its IOM client library (see the README).
Public Class Innovator

    Private ReadOnly _connection As HttpServerConnection

    Public Sub New(connection As HttpServerConnection)
        _connection = connection
    End Sub

    Public Function applyAML(aml As String) As Item
        Return _connection.Apply(aml)
    End Function

End Class
