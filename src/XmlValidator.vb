' Validates an XML file against a single XSD and reports schema-reading issues and validation
' errors through progress events. ValidateParameters fills both paths from the input= and xsd=
' parameters and must run before RunTask. RunTask loads the document, reads the schema into an
' XmlSchemaSet and validates the document against it. The XSDErrors callback clears _inputIsValid,
' which becomes the task result.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema
Public Class XmlValidator
    Inherits DevTaskBase
    Public Overrides ReadOnly Property Name As String
        Get
            Return "XmlValidator"
        End Get
    End Property

    Private _xmlInputFilePath As String
    Private _xsdInputFilePath As String

    ''' <summary>
    ''' Starts True and is only ever set to False, never back. A second RunTask on the same instance
    ''' therefore stays False after any earlier failure.
    ''' </summary>
    Private _inputIsValid As Boolean = True

    Public Overrides Function RunTask() As Boolean
        Dim doc As XDocument = XDocument.Load(Me._xmlInputFilePath)

        Dim myschema As XmlSchema
        Using xsdFile As New XmlTextReader(Me._xsdInputFilePath)
            ' Setting XmlResolver to Nothing stops this reader from fetching external resources
            ' while it reads the schema.
            xsdFile.XmlResolver = Nothing
            ' With a handler supplied, XmlSchema.Read reports problems to ValidateXSD instead of
            ' throwing. Those reports do not change the task result.
            myschema = XmlSchema.Read(xsdFile, AddressOf ValidateXSD)
        End Using

        Dim schemaSet As XmlSchemaSet
        schemaSet = New XmlSchemaSet()

        schemaSet.Add(myschema)

        ' With a handler supplied, Validate reports every error through XSDErrors instead of
        ' throwing at the first one.
        doc.Validate(schemaSet, AddressOf XSDErrors)

        Return _inputIsValid
    End Function

    Public Overrides Function ValidateParameters() As Boolean
        Dim inputValid As Boolean = True
        Dim xsdValid As Boolean = True

        Me._xmlInputFilePath = Me.CommonParameterValidation.GetFileFromInput("input")
        If (Me._xmlInputFilePath = String.Empty) Then
            inputValid = False
        End If

        Me._xsdInputFilePath = Me.CommonParameterValidation.GetFileFromInput("xsd")
        If (Me._xsdInputFilePath = String.Empty) Then
            xsdValid = False
        End If


        If inputValid AndAlso xsdValid Then
            Return True
        Else
            If Not inputValid Then
                Me.ReportProgress("input=xml_filepath parameter must be provided", Constants.MessageType.ErrorM)
            End If

            If Not xsdValid Then
                Me.ReportProgress("xsd=xsd_filepath parameter must be provided", Constants.MessageType.ErrorM)
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Sends a severity label first, then the message itself as a Normal message.
    ''' </summary>
    Private Sub ValidateXSD(sender As Object, args As ValidationEventArgs)
        If args.Severity = XmlSeverityType.Warning Then
            Me.ReportProgress("WARNING", Constants.MessageType.Warning)
        ElseIf args.Severity = XmlSeverityType.Error Then
            Me.ReportProgress("ERROR", Constants.MessageType.ErrorM)
        End If

        Me.ReportProgress(args.Message, Constants.MessageType.Normal)

    End Sub

    ''' <summary>
    ''' Each validation error is reported and marks the whole run as failed.
    ''' </summary>
    Private Sub XSDErrors(o As Object, e As ValidationEventArgs)
        Me.ReportProgress(e.Message, Constants.MessageType.ErrorM)
        Me._inputIsValid = False
    End Sub

End Class
