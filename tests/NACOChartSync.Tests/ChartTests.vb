Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Content
Imports PdfSharp.Pdf.Content.Objects

''' <summary>
''' Each test starts Form1 through Harness, drives it by the links and buttons a user clicks, and
''' checks the files under the sync and output folders and the rows that Harness.Query reads from
''' the database file.
''' </summary>
Public Class ChartTests
    Inherits ProgramTest

    ''' <summary>
    ''' The sync folder listing expected after syncing the SW and SC volumes, in the ordinal order
    ''' that FilesUnder returns. Each entry is a volume folder, then state__airport__chart
    ''' name__[airport name].pdf. Denver's NC-1 charts are absent because NC is never chosen.
    ''' </summary>
    Private ReadOnly chartsOfSWAndSC As String() = {
        "SC-2/TX__DFW__DALLAS SEVEN__[DALLAS-FORT WORTH INTL].pdf", "SC-2/TX__DFW__ILS OR LOC RWY 17C__[DALLAS-FORT WORTH INTL].pdf",
        "SC-5/TX__AUS__AIRPORT DIAGRAM__[AUSTIN-BERGSTROM INTL].pdf", "SC-5/TX__AUS__ILS OR LOC RWY 18L__[AUSTIN-BERGSTROM INTL].pdf",
        "SW-3/NM__ABQ__AIRPORT DIAGRAM__[ALBUQUERQUE INTL SUNPORT].pdf", "SW-3/NM__ABQ__ILS OR LOC-DME RWY 08__[ALBUQUERQUE INTL SUNPORT].pdf",
        "SW-4/AZ__PHX__AIRPORT DIAGRAM__[PHOENIX SKY HARBOR INTL].pdf", "SW-4/AZ__PHX__BRUSR ONE__[PHOENIX SKY HARBOR INTL].pdf",
        "SW-4/AZ__PHX__EAGUL SIX__[PHOENIX SKY HARBOR INTL].pdf", "SW-4/AZ__PHX__ILS OR LOC RWY 08__[PHOENIX SKY HARBOR INTL].pdf",
        "SW-4/AZ__PHX__RNAV (GPS) RWY 26__[PHOENIX SKY HARBOR INTL].pdf",
        "SW-4/AZ__SDL__AIRPORT DIAGRAM__[SCOTTSDALE].pdf", "SW-4/AZ__SDL__RNAV (GPS) RWY 03__[SCOTTSDALE].pdf"}

    ''' <summary>
    ''' One group file per SW airport, named like its charts without the chart name part.
    ''' </summary>
    Private ReadOnly groupsOfSW As String() = {
        "SW-3/NM__ABQ__[ALBUQUERQUE INTL SUNPORT].pdf", "SW-4/AZ__PHX__[PHOENIX SKY HARBOR INTL].pdf", "SW-4/AZ__SDL__[SCOTTSDALE].pdf"}

    ''' <summary>
    ''' These three helpers open a panel through its link, press its button and then wait in
    ''' WaitIdle until every worker and download has finished, so the next step sees the finished
    ''' result.
    ''' </summary>
    Private Sub UpdateDatabase()
        Harness.ClickLink(window.lblDatabase)
        window.btnUpdateDatabase.PerformClick()
        Harness.WaitIdle(window)
    End Sub

    Private Sub SyncCharts()
        Harness.ClickLink(window.lblSync)
        window.btnSync.PerformClick()
        Harness.WaitIdle(window)
    End Sub

    Private Sub CreateGroups()
        Harness.ClickLink(window.lblCreate)
        window.btnCreate.PerformClick()
        Harness.WaitIdle(window)
    End Sub

    ''' <summary>
    ''' Appends each relative path's last-write time in ticks, so comparing two listings catches any
    ''' file that was rewritten, added or removed, even when its bytes stayed the same.
    ''' </summary>
    Private Function WriteTimes(ByVal folder As String) As String()
        Return Harness.FilesUnder(folder).Select(Function(f) f & File.GetLastWriteTimeUtc(Path.Combine(folder, f)).Ticks).ToArray()
    End Function

    <Test>
    Public Sub SyncChartsFetchesTheChosenVolumesOnce()
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW, window.chkSC)
        SyncCharts()
        Assert.That(Harness.FilesUnder(Harness.SyncDir), [Is].EqualTo(chartsOfSWAndSC))
        Assert.That(File.ReadAllBytes(Path.Combine(Harness.SyncDir, chartsOfSWAndSC(0))), [Is].EqualTo(File.ReadAllBytes(Path.Combine(Harness.Site, "charts.example/tpp/2613/06039DAL.pdf"))))
        ' Only unchosen charts (Denver's) keep lastDownload 0, and each fetched chart records
        ' cycle 2613, so the UNION yields exactly these two values.
        Assert.That(Harness.Query("SELECT lastDownload FROM Charts WHERE uniqID LIKE 'KDEN%' UNION SELECT DISTINCT lastDownload FROM Charts WHERE uniqID NOT LIKE 'KDEN%'"), [Is].EquivalentTo({"0", "2613"}))
        Assert.That(window.lblProgress.Text & window.lblRegion.Text, [Is].Empty)
        ' A second sync must find every file present and non-empty and rewrite none of them, so
        ' every write time stays the same.
        Dim fetched As String() = WriteTimes(Harness.SyncDir)
        SyncCharts()
        Assert.That(WriteTimes(Harness.SyncDir), [Is].EqualTo(fetched))
        Assert.That(window.prgSync.Style, [Is].EqualTo(ProgressBarStyle.Continuous))
    End Sub

    <Test>
    Public Sub SyncChartsFetchesAMissingOrEmptyFileAgain()
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW)
        SyncCharts()
        Restart()
        ' After the restart, a deleted file and a zero-length one must both be fetched again,
        ' though their charts were already downloaded once.
        Dim deleted As String = Path.Combine(Harness.SyncDir, "SW-4/AZ__SDL__AIRPORT DIAGRAM__[SCOTTSDALE].pdf")
        Dim emptied As String = Path.Combine(Harness.SyncDir, "SW-3/NM__ABQ__AIRPORT DIAGRAM__[ALBUQUERQUE INTL SUNPORT].pdf")
        File.Delete(deleted)
        File.WriteAllText(emptied, "")
        SyncCharts()
        Assert.That(New FileInfo(deleted).Length, [Is].GreaterThan(0))
        Assert.That(New FileInfo(emptied).Length, [Is].GreaterThan(0))
    End Sub

    <Test>
    Public Sub SyncChartsDeletesTheFilesOfRemovedCharts()
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW)
        SyncCharts()
        ' The next cycle withdraws Scottsdale's airport diagram, EAGUL SEVEN replaces EAGUL SIX, and
        ' BRUSR ONE's record says it changed (C).
        Harness.EditSite(Harness.Metafile, Function(text) text.Replace("<useraction></useraction>" & vbLf & "          <pdf_name>00897AD.PDF", "<useraction>D</useraction>" & vbLf & "          <pdf_name>00897AD.PDF").Replace("EAGUL SIX</chart_name>", "EAGUL SEVEN</chart_name>").Replace("<procuid>105<", "<procuid>205<").Replace("2613", "2614"))
        ' LastTPP 2613 names the cycle the database already holds, so 2614 is applied as an
        ' incremental update rather than as a reload from an empty table.
        Harness.EditSite(Harness.UpdateFile, Function(text) text.Replace("2613", "2614").Replace("LastTPP version=""2612""", "LastTPP version=""2613"""))
        ' The chart PDFs move with the cycle, so the program finds them under the 2614 folder.
        Directory.Move(Path.Combine(Harness.Site, "charts.example/tpp/2613"), Path.Combine(Harness.Site, "charts.example/tpp/2614"))
        Restart()
        UpdateDatabase()
        SyncCharts()
        Assert.That(File.Exists(Path.Combine(Harness.SyncDir, "SW-4/AZ__SDL__AIRPORT DIAGRAM__[SCOTTSDALE].pdf")), [Is].False)
        Assert.That(File.Exists(Path.Combine(Harness.SyncDir, "SW-4/AZ__SDL__RNAV (GPS) RWY 03__[SCOTTSDALE].pdf")))
        Assert.That(File.Exists(Path.Combine(Harness.SyncDir, "SW-4/AZ__PHX__EAGUL SIX__[PHOENIX SKY HARBOR INTL].pdf")), [Is].False)
        Assert.That(File.Exists(Path.Combine(Harness.SyncDir, "SW-4/AZ__PHX__EAGUL SEVEN__[PHOENIX SKY HARBOR INTL].pdf")))
        Assert.That(File.Exists(Path.Combine(Harness.SyncDir, "SW-4/AZ__PHX__BRUSR ONE__[PHOENIX SKY HARBOR INTL].pdf")))
        ' The changed chart was fetched again, so its lastDownload is the new cycle.
        Assert.That(Harness.Query("SELECT lastDownload FROM Charts WHERE uniqID = 'KPHX_104_1001_00322BRUSR.PDF'"), [Is].EqualTo({"2614"}))
    End Sub

    ''' <summary>
    ''' Runs the action with every web request answered by a server that breaks off each answer
    ''' partway, as a dropped connection does.
    ''' </summary>
    Private Sub WithDownloadsBrokenOff(ByVal action As Action)
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint when
        ' the proxy is set.
        Dim server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        server.Start()
        Dim answering As New Threading.Thread(
            Sub()
                Try
                    Do
                        Using client As Net.Sockets.TcpClient = server.AcceptTcpClient()
                            Dim reader As New StreamReader(client.GetStream())
                            ' Skips the request line and headers up to the blank line. At end of
                            ' stream ReadLine gives Nothing, which VB compares equal to "", so
                            ' that also ends the loop.
                            Do While reader.ReadLine() <> ""
                            Loop
                            ' Announces a chunk of 0x1000 (4096) bytes but sends only a few, then
                            ' closes the connection, so the client sees the body end early.
                            Dim answer As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Transfer-Encoding: chunked" & vbCrLf & vbCrLf & "1000" & vbCrLf & "%PDF-1.4 broken off")
                            client.GetStream().Write(answer, 0, answer.Length)
                        End Using
                    Loop
                Catch ex As Net.Sockets.SocketException
                    ' The server was stopped.
                End Try
            End Sub)
        answering.IsBackground = True
        answering.Start()
        Dim proxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        ' Every WebRequest that uses the default proxy now reaches this server. Finally restores
        ' the old proxy even if the action fails, and stopping the listener makes AcceptTcpClient
        ' throw, which ends the thread.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & CType(server.LocalEndpoint, Net.IPEndPoint).Port)
        Try
            action()
        Finally
            Net.WebRequest.DefaultWebProxy = proxy
            server.Stop()
        End Try
    End Sub

    <Test>
    Public Sub SyncChartsCountsNoBrokenOffDownload()
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW)
        WithDownloadsBrokenOff(AddressOf SyncCharts)
        ' A broken-off download must leave no partial file behind and must mark no chart as
        ' downloaded.
        Assert.That(Harness.FilesUnder(Harness.SyncDir), [Is].Empty)
        Assert.That(Harness.Query("SELECT DISTINCT lastDownload FROM Charts"), [Is].EqualTo({"0"}))
        ' The failed downloads stay queued, so the next run (Magic: Sync Charts stays disabled
        ' after a failed download) meets them when it queues the volume again, and still ends.
        Harness.ClickLink(window.lblEverything)
        Harness.WaitIdle(window)
        ' The welcome box shows again when Magic finishes, as MagicUpdatesSyncsAndCreatesInTurn
        ' also checks.
        Assert.That(window.boxWelcome.Visible)
    End Sub

    ''' <summary>The text that each page of the PDF shows, in page order.</summary>
    Private Function PageTexts(ByVal document As PdfDocument) As String()
        ' Joins the string operands of every Tj operator on a page, taken as they stand in the
        ' content stream with no font mapping.
        Return document.Pages.Cast(Of PdfPage).Select(Function(page) String.Join(" ", ContentReader.ReadContent(page).OfType(Of COperator).Where(Function(op) op.OpCode.Name = "Tj").Select(Function(op) CType(op.Operands(0), CString).Value))).ToArray()
    End Function

    ''' <summary>The bookmarks under an outline entry, read from the file's own dictionaries.</summary>
    Private Function Bookmarks(ByVal parent As PdfDictionary) As List(Of PdfDictionary)
        Dim items As New List(Of PdfDictionary)
        ' Walks the outline's linked list: the parent's /First, then each item's /Next until there
        ' is none. A parent without children yields an empty list.
        Dim item As PdfDictionary = parent.Elements.GetDictionary("/First")
        Do While item IsNot Nothing
            items.Add(item)
            item = item.Elements.GetDictionary("/Next")
        Loop
        Return items
    End Function

    <Test>
    Public Sub CreateGroupsWritesOneBookmarkedPDFPerAirport()
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW)
        SyncCharts()
        CreateGroups()
        Assert.That(Harness.FilesUnder(Harness.OutputDir), [Is].EqualTo(groupsOfSW))
        Using group As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(Path.Combine(Harness.OutputDir, groupsOfSW(1)), PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
            Dim pages As String() = PageTexts(group)
            Assert.That(pages.Length, [Is].EqualTo(7), "the contents page and each page of every chart")
            ' Skip(1) leaves out the contents page. BRUSR ONE's two pages follow one another.
            Assert.That(pages.Skip(1), [Is].EqualTo({
                "PHX APD AIRPORT DIAGRAM - page 1", "PHX DP BRUSR ONE - page 1", "PHX DP BRUSR ONE - page 2",
                "PHX IAP ILS OR LOC RWY 08 - page 1", "PHX IAP RNAV (GPS) RWY 26 - page 1", "PHX STAR EAGUL SIX - page 1"}))
            ' The top-level outline holds Contents and two groups. IAP charts sit under Approaches
            ' and the other charts under Procedures.
            Dim outlines As List(Of PdfDictionary) = Bookmarks(group.Internals.Catalog.Elements.GetDictionary("/Outlines"))
            Assert.That(outlines.Select(Function(o) o.Elements.GetString("/Title")), [Is].EqualTo({"Contents", "Procedures", "Approaches"}))
            Assert.That(Bookmarks(outlines(2)).Select(Function(o) o.Elements.GetString("/Title")), [Is].EqualTo({"[IAP] ILS OR LOC RWY 08", "[IAP] RNAV (GPS) RWY 26"}))
            Assert.That(Bookmarks(outlines(1)).Select(Function(o) o.Elements.GetString("/Title")), [Is].EqualTo({"[APD] AIRPORT DIAGRAM", "[DP] BRUSR ONE", "[STAR] EAGUL SIX"}))
        End Using
        ' Each SW airport that got a group has its synced flag set.
        Assert.That(Harness.Query("SELECT AirportID FROM Airports WHERE synced ORDER BY 1"), [Is].EqualTo({"ABQ", "PHX", "SDL"}))
    End Sub

    ''' <summary>The lines that the program drew on a page, read back through its fonts' ToUnicode maps.</summary>
    Private Function DrawnLines(ByVal page As PdfPage) As String()
        ' Builds a map from glyph code to character out of every font's ToUnicode map. For each
        ' <a><b><c> entry it maps code a to character c, so only the first code of each range is
        ' covered.
        Dim characters As New Dictionary(Of Integer, Char)
        Dim fonts As PdfDictionary = page.Resources.Elements.GetDictionary("/Font")
        For Each font As String In fonts.Elements.Keys
            Dim map As String = Text.Encoding.ASCII.GetString(fonts.Elements.GetDictionary(font).Elements.GetDictionary("/ToUnicode").Stream.UnfilteredValue)
            For Each range As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(map, "<(\w+)><\w+><(\w+)>")
                characters(Convert.ToInt32(range.Groups(1).Value, 16)) = ChrW(Convert.ToInt32(range.Groups(2).Value, 16))
            Next
        Next
        Return ContentReader.ReadContent(page).OfType(Of COperator).Where(Function(op) op.OpCode.Name = "Tj").Select(
            Function(op)
                Dim glyphs As String = CType(op.Operands(0), CString).Value
                ' Each glyph takes two characters, high byte first. For example, characters 0x00
                ' and 0x31 give code 0*256+49 = 49, which is then looked up in the map.
                Return New String(Enumerable.Range(0, glyphs.Length \ 2).Select(Function(n) characters(AscW(glyphs(2 * n)) * 256 + AscW(glyphs(2 * n + 1)))).ToArray())
            End Function).ToArray()
    End Function

    <Test>
    Public Sub CreateGroupsNumbersTheContentsByTheChartPages()
        ' Twenty more Phoenix charts make 25 entries, which still fit on one contents page.
        Dim records As String = String.Concat(Enumerable.Range(1, 20).Select(Function(n) "<record><chart_code>IAP</chart_code><chart_name>VISUAL RWY " & n.ToString("00") & "</chart_name><useraction></useraction><pdf_name>00322IL8.PDF</pdf_name><bvsection>SW</bvsection><bvpage>1</bvpage><procuid>" & (500 + n) & "</procuid></record>"))
        ' Replace with a count of 1 inserts the twenty records only at the first point just before
        ' </airport_name>. Every record reuses 00322IL8.PDF, so each new chart has one page.
        Harness.EditSite(Harness.Metafile, Function(metafile) New Text.RegularExpressions.Regex("(?=</airport_name>)").Replace(metafile, records, 1))
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW)
        SyncCharts()
        CreateGroups()
        Using group As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(Path.Combine(Harness.OutputDir, groupsOfSW(1)), PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
            ' Contents entries are the drawn lines that begin with a digit, such as "1. [APD]
            ' AIRPORT DIAGRAM....2".
            Dim entries As String() = DrawnLines(group.Pages(0)).Where(Function(line) Char.IsDigit(line(0))).ToArray()
            ' 27 = one contents page + the six pages of the original charts + 20 one-page charts.
            Assert.That(group.PageCount, [Is].EqualTo(27))
            Assert.That(entries.Length, [Is].EqualTo(25))
            ' Page numbers count the contents page. The first chart starts on page 2, and the
            ' 25th, EAGUL SIX, starts on the last page, 27.
            Assert.That(entries.First(), Does.StartWith("1. [APD] AIRPORT DIAGRAM.").And.EndWith(".2"))
            Assert.That(entries.Last(), Does.StartWith("25. [STAR] EAGUL SIX.").And.EndWith(".27"))
        End Using
    End Sub

    <Test>
    Public Sub CreateGroupsMakesOnlyMissingOrEmptyGroupsAgain()
        window = Harness.StartProgram()
        UpdateDatabase()
        ChooseVolumes(window.chkSW)
        SyncCharts()
        CreateGroups()
        Dim created As String() = WriteTimes(Harness.OutputDir)
        ' A second run must rewrite no group. After the first group is deleted and the third is
        ' emptied, a third run must rebuild both and leave the Phoenix group's write time
        ' unchanged.
        CreateGroups()
        Assert.That(WriteTimes(Harness.OutputDir), [Is].EqualTo(created))
        File.Delete(Path.Combine(Harness.OutputDir, groupsOfSW(0)))
        File.WriteAllText(Path.Combine(Harness.OutputDir, groupsOfSW(2)), "")
        CreateGroups()
        Assert.That(Harness.FilesUnder(Harness.OutputDir), [Is].EqualTo(groupsOfSW))
        Assert.That(New FileInfo(Path.Combine(Harness.OutputDir, groupsOfSW(2))).Length, [Is].GreaterThan(0))
        Assert.That(WriteTimes(Harness.OutputDir)(1), [Is].EqualTo(created(1)))
    End Sub

    <Test>
    Public Sub MagicUpdatesSyncsAndCreatesInTurn()
        window = Harness.StartProgram()
        ChooseVolumes(window.chkSW)
        Dim boxesSeen As New HashSet(Of String)
        Dim linksDisabled As Boolean = False
        ' Records each panel that becomes visible during the Magic run, and whether the database
        ' link was disabled at any point.
        For Each box As GroupBox In {window.boxDBUpdate, window.boxSync, window.boxCreate}
            AddHandler box.VisibleChanged, Sub(sender, e) If CType(sender, GroupBox).Visible Then boxesSeen.Add(CType(sender, GroupBox).Name)
        Next
        AddHandler window.lblDatabase.EnabledChanged, Sub(sender, e) linksDisabled = linksDisabled OrElse Not window.lblDatabase.Enabled
        Harness.ClickLink(window.lblEverything)
        Harness.WaitIdle(window)
        Assert.That(boxesSeen, [Is].EquivalentTo({"boxDBUpdate", "boxSync", "boxCreate"}))
        Assert.That(linksDisabled)
        Assert.That(window.boxWelcome.Visible AndAlso window.lblDatabase.Enabled AndAlso window.lblSync.Enabled AndAlso window.lblCreate.Enabled)
        ' 9 is the number of SW charts in chartsOfSWAndSC: two for Albuquerque, five for Phoenix
        ' and two for Scottsdale.
        Assert.That(Harness.FilesUnder(Harness.SyncDir).Length, [Is].EqualTo(9))
        Assert.That(Harness.FilesUnder(Harness.OutputDir), [Is].EqualTo(groupsOfSW))
    End Sub
End Class
