' Console entry point that runs one developer task, named by the first argument, and returns 0 on
' success or 1 on any failure. Main reads the configuration to decide whether output is also
' logged, checks the task name against DevTaskFactory, creates the task and gives it every
' argument. It then subscribes to the task's progress event, validates the task's parameters and
' runs it. All output goes through WriteLine, which colours console text by message type and, when
' logging is on, appends a timestamped line to a daily log file.
Imports System.IO

Friend Module MainModule

    ''' <summary>
    ''' Set from configuration near the start of Main, and WriteLine reads it on every message, so
    ''' the starting and configuration lines written before that assignment are never logged.
    ''' </summary>
    Private Property LogEnabled As Boolean = False

    Public Function Main(args As String()) As Integer


        Dim result As Integer


        WriteLine("Starting Aras Deveveloper Tool Task")

        Dim config As New ArasDeveloperTool.Configuration

        WriteLine("Configuration:")
        WriteLine(config.ToString())


        LogEnabled = config.IsLogEnabled


        Dim devTask As IDevTask = Nothing
        Try

            Dim params As New List(Of String)
            params.AddRange(args)

            For Each param As String In params
                Console.WriteLine(param)

            Next


            ' ValidateTaskInput ensures params(0) is a known task name, compared
            ' case-insensitively, before the factory is asked for it.
            If ValidateTaskInput(params) Then
                'Get Task
                devTask = ArasDeveloperTool.DevTaskFactory.GetDevTask(params(0))
                ' The task receives the full argument list, so its parameters still include the
                ' task name at index 0.
                devTask.Parameters = params

                'Handler for report progress
                AddHandler devTask.ReportProgress, AddressOf WriteLine

                'Validate parameters
                If Not ValidateParameters(devTask) Then
                    ' Every failure path returns 1, and the Finally block still runs on these
                    ' early Returns to detach the handler.
                    result = 1
                    Return result
                End If

                WriteLine("Running task: " + devTask.Name)
                If (devTask.RunTask()) Then
                Else
                    WriteLine("Task failed", Constants.MessageType.ErrorM)
                    result = 1

                    Return result
                End If
            Else
                result = 1
                Return result
            End If

            ' Reached only when RunTask returned True, and devTask is set here because every other
            ' branch has already returned.
            WriteLine("Task: " + devTask.Name + " completed!", Constants.MessageType.Success)
            result = 0


        Catch ex As Exception
            ' Exceptions from the factory, from validation or from the task itself end here, and
            ' ToString includes the stack trace.
            WriteLine(ex.ToString(), Constants.MessageType.ErrorM)
            result = 1
        Finally

            ' devTask stays Nothing when input validation failed or the factory threw, so there is
            ' no handler to remove.
            If devTask IsNot Nothing Then
                RemoveHandler devTask.ReportProgress, AddressOf WriteLine
            End If

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Validates input args from Arguments
    ''' </summary>
    ''' <param name="params"></param>
    ''' <returns></returns>
    Private Function ValidateTaskInput(params As List(Of String)) As Boolean
        Dim result As Boolean = True


        ' An empty argument list and an unknown task name both lead to the list of available task
        ' names being printed.
        If (params.Count() = 0) Then
            WriteLine("A task must be provided as an argument.", Constants.MessageType.Warning)
            result = False
        Else
            Dim paramTaskName As String = params.Item(0)

            'Confirm provided task exists
            If Not DevTaskFactory.GetDevTaskNames().Contains(paramTaskName, StringComparer.OrdinalIgnoreCase) Then
                WriteLine("Task not valid.", Constants.MessageType.Warning)
                result = False
            End If

        End If

        If (Not result) Then
            WriteLine("Availible tasks:")
            For Each taskName As String In DevTaskFactory.GetDevTaskNames()
                WriteLine(taskName)
            Next
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Validates input parameters
    ''' </summary>
    ''' <param name="task"></param>
    ''' <returns></returns>
    Private Function ValidateParameters(task As IDevTask) As Boolean

        WriteLine("Validating parameters")
        ' The check is left to the task itself, and only a False result adds the error message.
        Dim result As Boolean = task.ValidateParameters()

        If (result) Then
            Return True
        Else
            WriteLine("Failed to validate parameters.", Constants.MessageType.ErrorM)
            Return False
        End If

    End Function

    Private Sub WriteLine(ByVal message As String, ByVal messageType As Constants.MessageType)
        'Change color of message.
        Select Case messageType
            Case Constants.MessageType.Warning
                Console.ForegroundColor = ConsoleColor.Yellow
            Case Constants.MessageType.ErrorM
                Console.ForegroundColor = ConsoleColor.Red
            Case Constants.MessageType.Success
                Console.ForegroundColor = ConsoleColor.Green
        End Select

        Console.WriteLine(message)

        If (LogEnabled) Then
            'Write output to file.
            WriteToFile(message)
        End If

        Console.ResetColor()

    End Sub

    Private Sub WriteLine(ByVal message As String)
        WriteLine(message, Constants.MessageType.Normal)

    End Sub

    Private Sub WriteToFile(message As String)
        ' The name is the current date in yyyy-MM-dd form plus .log, so each day gets its own file
        ' in the application directory, and the file is opened, appended to and closed on every
        ' message.
        Dim fileName As String = DateTime.Now.ToString("yyyy-MM-dd") + ".log"
        Dim file As String = My.Application.Info.DirectoryPath & "\" & fileName
        message = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " : " + message
        Using writer As New StreamWriter(file, True)
            writer.WriteLine(message)
        End Using

    End Sub

End Module
