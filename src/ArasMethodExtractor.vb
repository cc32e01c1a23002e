' Exports VB Method items from Aras, one file per method under output_dir\VB, wrapping each
' method's code between template text read from two files. ValidateParameters must run first so
' that the base connection properties and _outputPath are set. RunTask then connects, runs the VB
' query, reports each method name and passes each item to CreateCodeFile. Each {GUID} placeholder
' in the templates is replaced with a newly generated identifier.
Imports System.IO
Public Class ArasMethodExtractor
    Inherits ArasDevTask

    Public Overrides ReadOnly Property Name As String
        Get
            Return "MethodExtractor"
        End Get
    End Property

    ''' <summary>
    ''' Fetches only the name and method_code columns of Method items whose method_type equals C#.
    ''' </summary>
    Private Const AMLMethodCSharpQuery = "<AML><Item type='Method' action='get' select='name,method_code'>" &
        "  <method_type condition='eq'>C#</method_type>" &
        "</Item></AML>"

    Private Const AMLMethodVBQuery = "<AML><Item type='Method' action='get' select='name,method_code'>" &
        "  <method_type condition='eq'>VB</method_type>" &
        "</Item></AML>"

    ''' <summary>
    ''' These relative paths resolve against the current working directory, not the executable's
    ''' folder.
    ''' </summary>
    Private Const VB_START_FILE_PATH As String = ".\Aras\MethodConfig\VBStart.txt"
    Private Const VB_END_FILE_PATH As String = ".\Aras\MethodConfig\VBEnd.txt"

    Private _outputPath As String

    Private Enum CodeType
        Csharp
        VB
    End Enum

    Public Overrides Function RunTask() As Boolean

        If Not Me.ArasConnection.Connect Then
            Me.ReportProgress("Could not connect to Aras", Constants.MessageType.ErrorM)
            Return False
        End If

        Dim res = Me.Innovator.applyAML(AMLMethodVBQuery)
        If res.isError Then
            Me.ReportProgress(res.getErrorString, Constants.MessageType.ErrorM)
            Return False
        End If
        ' Items are walked only when the result is a collection. Otherwise nothing is written and
        ' the task still returns True.
        If res.isCollection() Then
            Dim count As Integer = res.getItemCount
            For index As Integer = 0 To count - 1
                Dim methodItem As Aras.IOM.Item = res.getItemByIndex(index)
                Dim methodName As String = methodItem.getProperty("name")
                Me.ReportProgress(methodName)

                Me.CreateCodeFile(methodItem, CodeType.VB)

                ' For one hard-coded method name, the full method code is also echoed as a Success
                ' message.
                If methodName = "MY_SendPartToM3_OO" Then

                    Me.ReportProgress(res.getItemByIndex(index).getProperty("method_code"), Constants.MessageType.Success)
                End If

            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Base validation runs first, and output_dir is checked even when it fails, so both errors can
    ''' be reported together.
    ''' </summary>
    Public Overrides Function ValidateParameters() As Boolean
        Dim validParams As Boolean = MyBase.ValidateParameters()


        ' An empty result is treated as a missing output_dir.
        Dim outputPath = CommonParameterValidation.GetPathFromInput("output_dir")

        If (outputPath = String.Empty) Then
            Me.ReportProgress("No output_dir provided", Constants.MessageType.ErrorM)
            validParams = False
        Else
            _outputPath = outputPath
        End If

        Return validParams
    End Function

    Private Sub CreateCodeFile(methodItem As Aras.IOM.Item, methodCodeType As CodeType)
        Dim methodName As String = methodItem.getProperty("name")
        Dim codeFileName As String

        Dim methodCodeDir As String

        Select Case methodCodeType
            Case CodeType.VB
                codeFileName = methodName & ".vb"
                methodCodeDir = Path.Combine(Me._outputPath, "VB")
            Case CodeType.Csharp
                codeFileName = methodName & ".cs"
                methodCodeDir = Path.Combine(Me._outputPath, "CS")
            Case Else
                Me.ReportProgress("Code Type not implemented", Constants.MessageType.ErrorM)
                Exit Sub
        End Select

        ' CreateDirectory also creates any missing parent folders.
        If Not Directory.Exists(methodCodeDir) Then
            Directory.CreateDirectory(methodCodeDir)
        End If

        Dim codeFilePath As String = Path.Combine(methodCodeDir, codeFileName)

        Dim codeString As String

        Dim vbStartString As String
        Dim vbEndString As String
        ' The templates are read again on every call, once per exported method.
        Using sr As New StreamReader(VB_START_FILE_PATH)
            vbStartString = sr.ReadToEnd
        End Using

        ' The GUID is formatted without dashes and in upper case, giving 32 hex characters. The
        ' end template gets a separate NewGuid call, so the two values differ.
        vbStartString = vbStartString.Replace("{GUID}", Guid.NewGuid.ToString.Replace("-", "").ToUpper)

        codeString = methodItem.getProperty("method_code")

        Using sr As New StreamReader(VB_END_FILE_PATH)
            vbEndString = sr.ReadToEnd
        End Using

        vbEndString = vbEndString.Replace("{GUID}", Guid.NewGuid.ToString.Replace("-", "").ToUpper)

        ' StreamWriter replaces an existing file of the same name, so each run overwrites earlier
        ' exports.
        Using sw As New StreamWriter(codeFilePath)
            sw.Write(vbStartString)
            sw.Write(codeString)
            sw.Write(vbEndString)

        End Using
    End Sub

End Class
