' Provides the shared base for tasks that talk to an Aras Innovator server, taking connection
' settings from a property file named by a PROPERTYFILE= parameter. ValidateParameters scans the
' parameters, passes the file path to ConnectionPropertyfileParser and keeps its dictionary.
' ArasConnection later reads URL, database, user and password from that dictionary the first time
' it is used. If the dictionary was never loaded, the first read of ConnectionProperties runs the
' same scan, so validation can happen either way before a connection is built.
Imports Aras.IOM
Public MustInherit Class ArasDevTask
    Inherits DevTaskBase

#Region "Properties, variables, constructors"

    ''' <summary>
    ''' Loads lazily by running the parameter scan, but can still return Nothing when no valid
    ''' property file was found.
    ''' </summary>
    Private Property ConnectionProperties As Dictionary(Of String, String)
        Get
            If _connectionProperties Is Nothing Then
                Me.ValidateAndSetConnectionProperties()
            End If
            Return _connectionProperties
        End Get
        Set(value As Dictionary(Of String, String))
            _connectionProperties = value
        End Set
    End Property
    Private _connectionProperties As Dictionary(Of String, String)

    ''' <summary>
    ''' Reflects only the last PROPERTYFILE= parameter scanned, while _connectionProperties keeps
    ''' the dictionary from the last valid one.
    ''' </summary>
    Private _containsValidPropertyFile As Boolean = False

    ''' <summary>
    ''' Built once and then cached. Keys are the enum member names as strings, so the file must use
    ''' ARAS_URL, ARAS_DATABASE, ARAS_USER and ARAS_PASSWORD exactly. Building it does not open it,
    ''' so callers still call Connect.
    ''' </summary>
    Protected ReadOnly Property ArasConnection As Connection
        Get
            If _arasConnection Is Nothing Then
                _arasConnection = New Connection(
                    Me.ConnectionProperties(Constants.ARAS_CONNECTION_PARAMS.ARAS_URL.ToString),
                    Me.ConnectionProperties(Constants.ARAS_CONNECTION_PARAMS.ARAS_DATABASE.ToString),
                    Me.ConnectionProperties(Constants.ARAS_CONNECTION_PARAMS.ARAS_USER.ToString),
                    Me.ConnectionProperties(Constants.ARAS_CONNECTION_PARAMS.ARAS_PASSWORD.ToString))
            End If
            Return _arasConnection
        End Get
    End Property
    Private _arasConnection As Connection

    Protected ReadOnly Property Innovator As Innovator
        Get
            Return Me.ArasConnection.GetInnovator
        End Get
    End Property

    Protected Sub New()

    End Sub


#End Region

#Region "Base methods"
    Public Overrides Function ValidateParameters() As Boolean
        Return Me.ValidateAndSetConnectionProperties()
    End Function

    ''' <summary>
    ''' The prefix match ignores case. Split("=")(1) keeps only the text between the first and
    ''' second '=', so "PROPERTYFILE=C:\a=b.txt" yields "C:\a".
    ''' </summary>
    Public Function ValidateAndSetConnectionProperties() As Boolean

        For Each param In Me.Parameters
            If param.ToUpper.StartsWith("PROPERTYFILE=") Then
                Dim propfilePath As String = param.Split("=")(1)

                Dim propFileLoader As New ConnectionPropertyfileParser(propfilePath)
                ' Reading IsPropertyFileValid is what parses the file and fills both Properties
                ' and ErrorMessages.
                If (propFileLoader.IsPropertyFileValid) Then
                    Me._containsValidPropertyFile = True
                    Me._connectionProperties = propFileLoader.Properties

                Else
                    Me._containsValidPropertyFile = False
                    For Each errMsg In propFileLoader.ErrorMessages
                        Me.ReportProgress(errMsg, Constants.MessageType.ErrorM)
                    Next
                End If

            End If

        Next

        If Me._containsValidPropertyFile Then
            Return True
        Else
            Me.ReportProgress("PropertyFile status: " & Me._containsValidPropertyFile)
            Me.ReportProgress("No propertyFile provided.", Constants.MessageType.ErrorM)
            Return False

        End If

    End Function

#End Region

    ''' <summary>
    ''' Returns the value of the first ENV= parameter, matched without regard to case, or an empty
    ''' string when there is none. It uses the same split as PROPERTYFILE=.
    ''' </summary>
    Protected Function GetEnvParameter() As String
        For Each param In Me.Parameters
            If param.ToUpper.StartsWith("ENV=") Then
                Return param.Split("=")(1)
            End If
        Next

        Return String.Empty
    End Function
End Class
