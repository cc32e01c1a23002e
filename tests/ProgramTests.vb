Imports System.IO
Imports Xunit
''' <summary>
''' Starts the built program under Mono, as a user does.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Reads all standard output before WaitForExit, so a full pipe cannot stall the child. The
    ''' exit code is returned and the text comes back through output.
    ''' </summary>
    Private Function Start(folder As String, arguments As String, ByRef output As String) As Integer
        Dim info As New ProcessStartInfo("mono", "ArasDeveloperTool.exe " & arguments) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using program As Process = Process.Start(info)
            output = program.StandardOutput.ReadToEnd
            program.WaitForExit()
            Return program.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub MissingOrUnknownTaskListsTheTasksAndFails()
        ' An empty argument list and an unknown name take the same path: exit code 1 and a task
        ' list with About and RunAML on consecutive lines.
        For Each arguments In {"", "Foo"}
            Dim output As String = Nothing
            Assert.Equal(1, Start(OutputFolder, arguments, output))
            Assert.Contains("Availible tasks:" & Environment.NewLine & "About" & Environment.NewLine & "RunAML", output)
        Next
    End Sub

    <Fact>
    Public Sub AboutAppendsToTheLogWhenEnabled()
        ' A fresh folder holds copies of the program, its config and the library, so the config
        ' edit and the log file stay out of the shared output folder.
        Dim folder As String = TempFolder()
        For Each name In {"ArasDeveloperTool.exe", "ArasDeveloperTool.exe.config", "Aras.IOM.dll"}
            File.Copy(Path.Combine(OutputFolder, name), Path.Combine(folder, name))
        Next
        Dim config As String = Path.Combine(folder, "ArasDeveloperTool.exe.config")
        ' A plain text replace: if the config does not hold LogEnabled with value "false" in
        ' exactly this form, logging stays off and Single below fails.
        File.WriteAllText(config, File.ReadAllText(config).Replace("""LogEnabled"" value=""false""", """LogEnabled"" value=""true"""))

        Dim output As String = Nothing
        Assert.Equal(0, Start(folder, "About", output))
        Assert.Contains("Task: About completed!", output)
        ' Single requires exactly one .log file in the folder.
        Dim log As String = File.ReadAllText(Directory.GetFiles(folder, "*.log").Single)
        Assert.Contains(" : ArasDeveloperTool 1.0.0.0", log)
        Assert.Contains(" : Task: About completed!", log)
        ' The log must not contain the Configuration's text, which names LogEnabled.
        Assert.DoesNotContain("LogEnabled", log)
    End Sub

End Class
