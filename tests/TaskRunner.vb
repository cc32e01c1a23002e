Imports System.IO
''' <summary>
''' Runs tasks as MainModule joins them, in the output folder, where the program's files and the
''' stand-in's sample store lie.
''' </summary>
Public Module TaskRunner

    Public ReadOnly OutputFolder As String = AppDomain.CurrentDomain.BaseDirectory

    Public ReadOnly SampleProperties As String = "PROPERTYFILE=" & Path.Combine("sample", "sample.properties")

    ''' <summary>
    ''' Validates and runs the task named by the first argument; messages gets every message.
    ''' </summary>
    Public Function Run(messages As List(Of String), ParamArray args As String()) As Boolean
        Environment.CurrentDirectory = OutputFolder
        Dim devTask As IDevTask = DevTaskFactory.GetDevTask(args(0))
        devTask.Parameters = args.ToList
        AddHandler devTask.ReportProgress, Sub(message, messageType) messages.Add(message)
        Return devTask.ValidateParameters() AndAlso devTask.RunTask()
    End Function

    Public Function TempFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
    End Function

    ''' <summary>
    ''' Writes text to a file in a new temporary folder and gives its path.
    ''' </summary>
    Public Function TempFile(name As String, text As String) As String
        Dim file As String = Path.Combine(TempFolder(), name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

End Module
