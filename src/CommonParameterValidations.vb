'''' <summary>
'''' Common Parameter Validations
'''' </summary>
Public Class CommonParameterValidations

    Private Property Parameters As List(Of String)
    Sub New(parameterList As List(Of String))
        Me.Parameters = parameterList
    End Sub

    ''' <summary>
    ''' Gets file location from provided parameter
    ''' </summary>
    ''' <param name="parameterName"></param>
    ''' <returns></returns>
    Public Function GetFileFromInput(parameterName As String) As String
        ' Stays empty when no parameter matches, so callers get an empty string both for a missing
        ' parameter and for a path that does not exist.
        Dim _filePath As String = String.Empty

        For Each parameter As String In Me.Parameters
            ' Matching ignores case because both sides are upper-cased, so for
            ' GetFileFromInput("file"), "File=C:\a.txt" matches "FILE=" and yields "C:\a.txt" in
            ' its original case. Every parameter is checked, so the last match decides the result.
            If (parameter.ToUpper().Contains(parameterName.ToUpper() + "=")) Then
                _filePath = parameter.Split("=")(1)
                If Not System.IO.File.Exists(_filePath) Then
                    _filePath = String.Empty
                End If

            End If

        Next

        Return _filePath
    End Function

    ''' <summary>
    ''' Works like GetFileFromInput but checks the value with Directory.Exists, so a path to a file
    ''' gives an empty string here.
    ''' </summary>
    Public Function GetPathFromInput(parameterName As String) As String
        Dim _directoryPath As String = String.Empty

        For Each parameter As String In Me.Parameters
            If (parameter.ToUpper().Contains(parameterName.ToUpper() + "=")) Then
                _directoryPath = parameter.Split("=")(1)
                If Not System.IO.Directory.Exists(_directoryPath) Then
                    _directoryPath = String.Empty
                End If

            End If

        Next

        Return _directoryPath

    End Function

End Class
