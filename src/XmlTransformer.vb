' Applies an XSLT stylesheet to an XML file and reports the transformed text as a single progress
' message. ValidateParameters must run first to fill both paths from the input= and xsl=
' parameters. RunTask loads each file into an XmlDocument, reads its OuterXml back through an
' XmlReader, compiles the stylesheet and transforms the input into a StringBuilder. No Aras
' connection or property file is involved.
Imports System.Xml
Imports System.Xml.Xsl
Imports System.IO
Imports System.Text
Public Class XmlTransformer
    Inherits DevTaskBase

    Public Overrides ReadOnly Property Name As String
        Get
            Return "XmlTransform"
        End Get
    End Property

    Private _xmlInputFilePath As String

    Private _xslInputFilePath As String

    Public Overrides Function RunTask() As Boolean
        Me.ReportProgress("Starting " & Me.Name)

        Dim xslt As New XslCompiledTransform

        Dim xsltSheet As New XmlDocument()

        ' Load throws when the file is missing or malformed, and nothing here catches the
        ' exception, so it reaches the caller.
        xsltSheet.Load(Me._xslInputFilePath)


        Dim xslTransformString As String = xsltSheet.OuterXml
        Using xslString As New StringReader(xslTransformString)
            Dim xslReader As XmlReader = XmlReader.Create(xslString)
            xslt.Load(xslReader)
        End Using

        Dim results As New StringBuilder

        Dim xmlInformation As New XmlDocument()
        xmlInformation.Load(Me._xmlInputFilePath)

        Dim informationXmlString As String = xmlInformation.OuterXml
        Using informationString As New StringReader(informationXmlString)

            Dim informationReader As XmlReader = XmlReader.Create(informationString)

            ' Disposing the writer flushes it, so the output is complete only after this block
            ' ends. XmlWriter.Create writes an XML declaration by default.
            Using writer As XmlWriter = XmlWriter.Create(results)
                xslt.Transform(informationReader, writer)
            End Using
        End Using



        ' The whole transformation result is sent as one message. The task returns True whenever
        ' no exception occurred.
        Me.ReportProgress(results.ToString)
        Me.ReportProgress("Completed " & Me.Name)

        Return True
    End Function

    Public Overrides Function ValidateParameters() As Boolean
        ' Both inputs are checked so that both missing-parameter messages can be shown together.
        Dim inputValid As Boolean = True
        Dim xslValid As Boolean = True

        ' An empty string from GetFileFromInput is taken to mean the parameter is missing.
        Me._xmlInputFilePath = Me.CommonParameterValidation.GetFileFromInput("input")
        If (Me._xmlInputFilePath = String.Empty) Then
            inputValid = False
        End If

        Me._xslInputFilePath = Me.CommonParameterValidation.GetFileFromInput("xsl")
        If (Me._xslInputFilePath = String.Empty) Then
            xslValid = False
        End If


        If inputValid AndAlso xslValid Then
            Return True
        Else
            If Not inputValid Then
                Me.ReportProgress("input=xml_filepath parameter must be provided", Constants.MessageType.ErrorM)
            End If

            If Not xslValid Then
                Me.ReportProgress("xsl=xsl_filepath parameter must be provided", Constants.MessageType.ErrorM)
            End If

        End If

        Return False
    End Function


End Class
