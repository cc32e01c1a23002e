''' <summary>
''' Message types of ReportProgress and the keys of the connection property file.
''' </summary>
Public Class Constants

    Public Enum MessageType
        Normal
        Warning
        ErrorM
        Success
    End Enum

    ''' <summary>
    ''' ToString of each value is the property file's key.
    ''' </summary>
    Public Enum ARAS_CONNECTION_PARAMS
        ARAS_URL
        ARAS_DATABASE
        ARAS_USER
        ARAS_PASSWORD
    End Enum

End Class
