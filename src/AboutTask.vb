''' <summary>
''' Reports the program's title, version and description.
''' </summary>
Public Class AboutTask
    Inherits DevTaskBase

    ''' <summary>
    ''' The first argument selects a task by this name; a missing or unknown name lists the tasks
    ''' with About before RunAML.
    ''' </summary>
    Public Overrides ReadOnly Property Name As String
        Get
            Return "About"
        End Get
    End Property

    ''' <summary>
    ''' Reports two messages, the title with the version and then the description, and needs no
    ''' connection.
    ''' </summary>
    Public Overrides Function RunTask() As Boolean
        Me.ReportProgress(My.Application.Info.Title & " " & My.Application.Info.Version.ToString)
        Me.ReportProgress(My.Application.Info.Description)
        Return True
    End Function

    Public Overrides Function ValidateParameters() As Boolean
        Return True
    End Function

End Class
