Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit
''' <summary>
''' Server tasks against the stand-in's sample store.
''' </summary>
Public Class ServerTaskTests

    ''' <summary>
    ''' No password line is included, so each test appends ARAS_PASSWORD to complete the file or
    ''' leaves it out to break it. "sample" is resolved against the output folder, which Run makes
    ''' current.
    ''' </summary>
    Private Const SampleConnection As String = "ARAS_URL=sample" & vbLf & "ARAS_DATABASE=InnovatorSolutions" & vbLf & "ARAS_USER=admin" & vbLf

    ''' <summary>
    ''' Each test instance writes this to a new temporary folder. The password does not match the
    ''' sample login, so Connect fails.
    ''' </summary>
    Private ReadOnly _wrongPassword As String = "PROPERTYFILE=" & TempFile("p.properties", SampleConnection & "ARAS_PASSWORD=wrong")

    <Fact>
    Public Sub RunAMLReportsTheMatchingItems()
        Dim messages As New List(Of String)
        ' RunAML reports the whole result as a single message, which parses as one Result element.
        Assert.True(Run(messages, "RunAML", SampleProperties, "input=" & Path.Combine("sample", "get-parts.xml")))
        Dim result As XElement = XElement.Parse(messages.Single)
        ' Matches keep the order of the store file, because Apply appends them in document order.
        Assert.Equal({"P-1000", "P-1001", "P-1002"}, result.Elements("Item").Select(Function(item) item.Element("item_number").Value))
    End Sub

    <Fact>
    Public Sub RunAMLFailsOnAnErrorResultOrAWrongPassword()
        Dim messages As New List(Of String)
        ' Apply rejects any action other than get with a Fault, and RunAML reports that Fault's
        ' text.
        Dim addAml As String = TempFile("add.xml", "<AML><Item type='Part' action='add'><name>Nut</name></Item></AML>")
        Assert.False(Run(messages, "RunAML", SampleProperties, "input=" & addAml))
        Assert.Equal({"Action not supported: add"}, messages)

        messages.Clear()
        ' With a failed login, the task stops before the AML file is read, so the connect message
        ' is the only one.
        Assert.False(Run(messages, "RunAML", _wrongPassword, "input=" & addAml))
        Assert.Equal({"Could not connect to Aras"}, messages)
    End Sub

    <Fact>
    Public Sub PropertyFileNeedsEveryKeyAndMustExist()
        Dim messages As New List(Of String)
        Dim noPassword As String = TempFile("p.properties", SampleConnection)
        ' The file lacks ARAS_PASSWORD, and the first message names the missing key.
        Assert.False(Run(messages, "RunAML", "PROPERTYFILE=" & noPassword, "input=" & Path.Combine("sample", "get-parts.xml")))
        Assert.Equal("Missing ARAS_PASSWORD property", messages(0))

        messages.Clear()
        ' A valid DATE does not save the run: a missing property file still fails validation.
        Assert.False(Run(messages, "AdminTypeModifications", "PROPERTYFILE=missing.properties", "DATE=2026-12-01"))
        Assert.Equal("File not found: missing.properties", messages(0))
    End Sub

    <Fact>
    Public Sub PackageCheckerReportsItemsInNoPackage()
        Dim messages As New List(Of String)
        Assert.True(Run(messages, "PackageChecker", SampleProperties, "PREFIX=MY_"))
        Assert.Contains("Count: 8", messages)
        Assert.Contains("Match count: 2", messages)
        Assert.Contains("Unmatched count: 6", messages)
        ' MY_Project Part is a relationship, so 5 of the 6 are listed.
        Dim unmatched = messages.Where(Function(m) m.Contains("Modified: ")).ToList
        Assert.Equal(5, unmatched.Count)
        Assert.StartsWith("ItemType - MY_Order , IT04" & Environment.NewLine & "Modified: 2026-11-20 11:15:00", unmatched(0))

        ' Without PREFIX, validation fails. messages is not cleared, so the next check reads only
        ' its last entry.
        Assert.False(Run(messages, "PackageChecker", SampleProperties))
        Assert.False(Run(messages, "PackageChecker", _wrongPassword, "PREFIX=MY_"))
        Assert.Equal("Could not connect to Aras", messages.Last)
    End Sub

    <Fact>
    Public Sub AdminTypeModificationsReportsItemTypesSinceTheDate()
        Dim messages As New List(Of String)
        ' Only ItemTypes modified on or after the cutoff are listed, in store order, followed by
        ' their count.
        Assert.True(Run(messages, "AdminTypeModifications", SampleProperties, "DATE=2026-12-01"))
        Assert.Equal({"ItemType - MY_Project , 2026-12-05 09:30:00", "ItemType - MY_Project Part , 2026-12-10 14:00:00", "Count: 2"}, messages)

        messages.Clear()
        ' The property file is valid, so base validation adds nothing and the DATE message is the
        ' only one.
        Assert.False(Run(messages, "AdminTypeModifications", SampleProperties, "DATE=abc"))
        Assert.Equal({"DATE=yyyy-MM-dd parameter must be provided"}, messages)
    End Sub

    <Fact>
    Public Sub StatusCheckServiceCountsPartsModifiedToday()
        ' The sample's newest Part is moved to the first second of today.
        Dim store As String = File.ReadAllText(Path.Combine(OutputFolder, "sample", "InnovatorSolutions.xml"))
        ' The newest Part's timestamp is set to one second past today's midnight, so it counts as
        ' modified today whenever the test runs.
        Dim storeFile As String = TempFile("InnovatorSolutions.xml", store.Replace("2026-12-16T08:00:00", Date.Today.ToString("yyyy-MM-dd") & "T00:00:01"))
        ' ARAS_URL points at the temporary folder with the edited store. The database name is
        ' kept, so the store's file name still matches.
        Dim properties As String = TempFile("p.properties", SampleConnection.Replace("=sample", "=" & Path.GetDirectoryName(storeFile)) & "ARAS_PASSWORD=innovator")

        Dim messages As New List(Of String)
        Dim devTask As IDevTask = DevTaskFactory.GetDevTask("StatusCheckService")
        ' The first parameter is the task name, as Run passes it. INTERVAL=0 removes the wait
        ' between rounds.
        devTask.Parameters = {"StatusCheckService", "PROPERTYFILE=" & properties, "INTERVAL=0"}.ToList
        ' The service loops for ever: the first count ends it.
        AddHandler devTask.ReportProgress, Sub(message, messageType)
                                               messages.Add(message)
                                               ' The exception thrown from the handler comes out of
                                               ' RunTask, and that ends the loop.
                                               If message.StartsWith("Parts modfied today") Then Throw New OperationCanceledException()
                                           End Sub
        Assert.True(devTask.ValidateParameters())
        Assert.Throws(Of OperationCanceledException)(Function() devTask.RunTask())
        ' The second message reports the sleep time taken from INTERVAL.
        Assert.Equal("Sleeptime (ms): 0", messages(1))
        Assert.Equal("Parts modfied today: 1", messages.Last)

        Assert.False(Run(messages, "StatusCheckService", _wrongPassword))
        Assert.Equal("Could not connect to Aras", messages.Last)
    End Sub

    <Fact>
    Public Sub ExtractMethodsWritesEachVBMethodInItsTemplate()
        Dim outputDir As String = TempFolder()
        Dim messages As New List(Of String)
        Assert.True(Run(messages, "ExtractMethods", SampleProperties, "output_dir=" & outputDir))
        ' Only the VB methods are written, under a VB subfolder, one file named after each method.
        Assert.Equal({"MY_CalcWeight.vb", "MY_Hello.vb"}, Directory.GetFiles(outputDir, "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))

        ' The templates are read relative to the output folder, which Run made the current
        ' directory.
        Dim start As String = File.ReadAllText(Path.Combine("Aras", "MethodConfig", "VBStart.txt"))
        Dim ending As String = File.ReadAllText(Path.Combine("Aras", "MethodConfig", "VBEnd.txt"))
        ' The file must be exactly the start template, with {GUID} as 32 uppercase hex digits,
        ' then the method code, then the end template. Regex.Escape escapes only the opening
        ' brace, which gives "\{GUID}" for Replace.
        Assert.Matches("^" & Regex.Escape(start).Replace("\{GUID}", "[0-9A-F]{32}") & Regex.Escape("Return Me.getInnovator().newResult(""Hello"")" & ending) & "$",
                       File.ReadAllText(Path.Combine(outputDir, "VB", "MY_Hello.vb")))

        ' A nonexistent output_dir fails validation, and its message comes last.
        Assert.False(Run(messages, "ExtractMethods", SampleProperties, "output_dir=" & Path.Combine(outputDir, "missing")))
        Assert.Equal("No output_dir provided", messages.Last)
    End Sub

End Class
