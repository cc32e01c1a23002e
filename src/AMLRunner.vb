''' <summary>
''' Applies the AML of the input= file and reports the result's XML.
''' </summary>
Public Class AMLRunner
    Inherits ArasDevTask

    Public Overrides ReadOnly Property Name As String
        Get
            Return "RunAML"
        End Get
    End Property

    Private _amlFilePath As String

    Public Overrides Function RunTask() As Boolean
        If Not Me.ArasConnection.Connect Then
            Me.ReportProgress("Could not connect to Aras", Constants.MessageType.ErrorM)
            Return False
        End If

        Dim result As Aras.IOM.Item = Me.Innovator.applyAML(IO.File.ReadAllText(Me._amlFilePath))
        If result.isError Then
            Me.ReportProgress(result.getErrorString, Constants.MessageType.ErrorM)
            Return False
        End If

        Me.ReportProgress(result.ToString)
        Return True
    End Function

    Public Overrides Function ValidateParameters() As Boolean
        ' The base result is kept, but input is still checked, so both errors can be reported in
        ' one run.
        Dim validParams As Boolean = MyBase.ValidateParameters()

        Me._amlFilePath = Me.CommonParameterValidation.GetFileFromInput("input")
        If (Me._amlFilePath = String.Empty) Then
            Me.ReportProgress("input=aml_filepath parameter must be provided", Constants.MessageType.ErrorM)
            validParams = False
        End If

        Return validParams
    End Function

End Class
