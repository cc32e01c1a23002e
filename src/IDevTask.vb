''' <summary>
''' Task contract: MainModule sets Parameters, calls ValidateParameters, then RunTask, and listens
''' to ReportProgress.
''' </summary>
Public Interface IDevTask
    ReadOnly Property Name As String
    Property Parameters As List(Of String)
    Function ValidateParameters() As Boolean
    Function RunTask() As Boolean
    Event ReportProgress(message As String, messageType As Constants.MessageType)
End Interface
