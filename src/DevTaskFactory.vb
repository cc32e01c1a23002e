''' <summary>
''' Maps a task name to a new task instance. Matching ignores case because both the input and each
''' case label are upper-cased, so "extractmethods" yields an ArasMethodExtractor. Empty or unknown
''' names return Nothing, and in VB a Nothing argument also equals String.Empty, so callers must
''' check the result. GetDevTaskNames returns a new list of the same eight names in display casing.
''' That list is separate from the Select Case, so a new task has to be added to both.
''' </summary>
Public Class DevTaskFactory

    Public Shared Function GetDevTask(taskName As String) As IDevTask
        If (taskName = String.Empty) Then
            Return Nothing
        End If

        taskName = taskName.ToUpper

        Select Case (taskName)
            Case "RunAML".ToUpper

                Return New AMLRunner()

            Case "PackageChecker".ToUpper
                Return New PackageChecker()

            Case "ABOUT"

                Return New AboutTask()

            Case "AdminTypeModifications".ToUpper

                Return New AdminTypeModificationChecker()

            Case "XmlTransformer".ToUpper
                Return New XmlTransformer()

            Case "XmlValidator".ToUpper
                Return New XmlValidator()

            Case "ExtractMethods".ToUpper
                Return New ArasMethodExtractor()

            Case "StatusCheckService".ToUpper
                Return New StatusCheckService()

            Case Else
                Return Nothing
        End Select

    End Function

    Public Shared Function GetDevTaskNames() As List(Of String)
        Dim tasks As New List(Of String)

        tasks.Add("About")
        tasks.Add("RunAML")
        tasks.Add("PackageChecker")
        tasks.Add("AdminTypeModifications")
        tasks.Add("XmlTransformer")
        tasks.Add("XmlValidator")
        tasks.Add("ExtractMethods")
        tasks.Add("StatusCheckService")
        Return tasks
    End Function


End Class
