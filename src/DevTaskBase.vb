''' <summary>
''' Implements IDevTask by forwarding the interface's RunTask and ValidateParameters to abstract
''' methods that subclasses override. It raises the interface's ReportProgress event through two
''' protected helpers, and the one-argument form sends Normal as the message type. Parameters is
''' created empty on first read, so subclasses can enumerate it without null checks.
''' CommonParameterValidations is constructed once, lazily, from the Parameters list as it stands at
''' first access, and is reused afterwards.
''' </summary>
Public MustInherit Class DevTaskBase
    Implements IDevTask

#Region "Properties"

    Public Overloads Function RunTaskBase() As Boolean Implements IDevTask.RunTask
        Return Me.RunTask()
    End Function

    Public MustOverride ReadOnly Property Name As String Implements IDevTask.Name

    Public Overloads Function ValidateParametersBase() As Boolean Implements IDevTask.ValidateParameters
        Return Me.ValidateParameters()
    End Function

    Public Property Parameters As List(Of String) Implements IDevTask.Parameters
        Get
            If _parameters Is Nothing Then
                _parameters = New List(Of String)
            End If
            Return _parameters
        End Get
        Set(value As List(Of String))
            _parameters = value
        End Set
    End Property
    Private _parameters As List(Of String)

    Private Event ReportProgressBase As IDevTask.ReportProgressEventHandler Implements IDevTask.ReportProgress

    Public MustOverride Function RunTask() As Boolean
    Public MustOverride Function ValidateParameters() As Boolean
#End Region
#Region "Methods"
    Protected Sub ReportProgress(ByVal message As String)
        Me.ReportProgress(message, Constants.MessageType.Normal)
    End Sub
    Protected Sub ReportProgress(ByVal message As String, messageType As Constants.MessageType)
        RaiseEvent ReportProgressBase(message, messageType)
    End Sub

    Private _commonParameterValidationField As CommonParameterValidations
    Protected ReadOnly Property CommonParameterValidation As CommonParameterValidations
        Get
            If _commonParameterValidationField Is Nothing Then
                _commonParameterValidationField = New CommonParameterValidations(Me.Parameters)
            End If
            Return _commonParameterValidationField
        End Get
    End Property

    Protected Sub New()
    End Sub


#End Region

End Class
