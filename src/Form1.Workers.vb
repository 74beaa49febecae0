' Brings the chart database up to date, downloads the chart PDFs it still needs, and builds one
' PDF per airport with a contents page and bookmarks; it can also build an HTML and MOBI book per
' volume. OnEverythingWork runs the stages in order. It starts the database, sync and create
' workers and polls their IsBusy flags between stages, reporting stage 1, 2 and 3, then 0 when
' everything has finished. Download state is shared between threads through downloadList and
' activeDownloads, and the _poolDownload semaphore hands each entry from the queue to one
' downloader thread. makeGroups writes the per-airport PDFs to paths that makePNG later rebuilds
' with the same formula.
Option Explicit On
Imports System.IO
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Net.FtpWebRequest
Imports System.Environment
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' RunWorkerAsync returns at once, so each later stage polls the earlier worker's IsBusy before
    ''' starting. The database step runs only when isDBCurrent is False, and cleanDB runs first only
    ''' when isDBLastVersion is also False.
    ''' </summary>
    Private Sub OnEverythingWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If Not isDBCurrent() Then
            everythingWorker.ReportProgress(1)
            If Not isDBLastVersion() Then
                cleanDB()
            End If
            dbWorker.RunWorkerAsync()
        End If

        If Not syncWorker.IsBusy Then
            ' The sync stage needs the updated database, so it waits here for dbWorker to finish.
            Do While dbWorker.IsBusy
                System.Threading.Thread.Sleep(100)
            Loop
            everythingWorker.ReportProgress(2)
            syncWorker.RunWorkerAsync()
        End If

        If Not createWorker.IsBusy Then
            ' The queue ends once it has started the last download, so the downloads still
            ' running are waited for as well.
            Do While queueDownloadWorker.IsBusy Or syncWorker.IsBusy Or activeDownloads > 0
                System.Threading.Thread.Sleep(500)
            Loop
            everythingWorker.ReportProgress(3)
            createWorker.RunWorkerAsync()
        End If

        ' Blocks until the create stage ends, so ReportProgress(0) is only sent after all stages
        ' have finished.
        Do While createWorker.IsBusy
            System.Threading.Thread.Sleep(500)
        Loop

        everythingWorker.ReportProgress(0)
    End Sub

    ''' <summary>
    ''' totalDownloadNeeded sets the size of the progress bar before sync() runs. The download queue
    ''' only starts when at least one download is needed.
    ''' </summary>
    Private Sub OnSyncWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        'This does the synchronization work.
        checkCharts()

        Dim ChartDLCount As Integer = totalDownloadNeeded()
        SetupSyncProgress(ChartDLCount)
        If ChartDLCount > 0 Then
            sync()
            ' Once sync() has run, this polls once a second until downloadList holds at least one
            ' entry, so the queue never starts on an empty list.
            Do While downloadList.Count = 0
                System.Threading.Thread.Sleep(1000)
            Loop
            If Not queueDownloadWorker.IsBusy Then
                queueDownloadWorker.RunWorkerAsync()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Holds _poolDownload for most of the run and uses it as a handoff. Each new downloader
    ''' removes its entry while the queue waits at the second WaitOne, and the queue only moves on
    ''' once that downloader calls Release. A VB For loop reads downloadList.Count once, so one
    ''' worker starts per entry counted at the start.
    ''' </summary>
    Private Sub OnQueueDownloadWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        _poolDownload.WaitOne()

        For counter As Integer = 1 To downloadList.Count
            ' Keeps the number of running downloaders below maxDownloads before each new one is
            ' created.
            Do While activeDownloads >= maxDownloads
                System.Threading.Thread.Sleep(50)
            Loop
            ' Briefly frees the list so that a failed download can put its entry back before the
            ' next worker starts.
            _poolDownload.Release()
            Dim singleDownload As BackgroundWorker = New BackgroundWorker()
            AddHandler singleDownload.DoWork, AddressOf OnDownloaderWork
            ' Counted before the worker starts, so this loop and OnEverythingWork see it at once.
            ' OnDownloaderWork lowers the count when it finishes.
            Interlocked.Increment(activeDownloads)
            _poolDownload.WaitOne()
            singleDownload.RunWorkerAsync()
            _poolDownload.WaitOne()
        Next
        _poolDownload.Release()
    End Sub
    Private Sub makeNeededPRCVolume(volume As String)
        Dim PRCCount As Integer = downloadNeededVolumeCount(volume)
        Dim PRC As String = Nothing
        SetupCreateProgress(createdVolumeCount(volume))

        ' A volume is only built when it has no downloads still needed, and the MOBI only from
        ' the HTML that makePNG wrote.
        If PRCCount = 0 Then
            PRC = makePNG(volume)
            If PRC IsNot Nothing Then createMOBIDoc(PRC)
        End If
    End Sub
    ''' <summary>
    ''' The second check lets a second makeGroups pass handle airports still left unsynced after the
    ''' first pass. The counts are refreshed with checkCharts and checkAirports before it.
    ''' </summary>
    Private Sub OnCreateWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        'This does the pdf creation work
        checkCharts()
        checkAirports()
        Dim ChartCreateCount As Integer = createNeededCount()
        SetupCreateProgress(ChartCreateCount)
        If ChartCreateCount > 0 Then
            makeGroups()
            checkCharts()
            checkAirports()
            ChartCreateCount = createNeededCount()
            SetupCreateProgress(ChartCreateCount)
            If ChartCreateCount > 0 Then
                makeGroups()
            End If
        End If

        ' Each volume has its own setting and is built in this fixed order, one after another on
        ' this thread.
        If createMOBI Then
            If My.Settings.AKSync Then makeNeededPRCVolume("AK")
            If My.Settings.ECSync Then makeNeededPRCVolume("EC")
            If My.Settings.NCSync Then makeNeededPRCVolume("NC")
            If My.Settings.NESync Then makeNeededPRCVolume("NE")
            If My.Settings.NWSync Then makeNeededPRCVolume("NW")
            If My.Settings.PCSync Then makeNeededPRCVolume("PC")
            If My.Settings.SCSync Then makeNeededPRCVolume("SC")
            If My.Settings.SESync Then makeNeededPRCVolume("SE")
            If My.Settings.SWSync Then makeNeededPRCVolume("SW")
        End If

    End Sub
    ''' <summary>
    ''' Copies every page of each listed file, in the order of the SortedList keys, into one new
    ''' document. success becomes True after each file, and any exception sets it to False and skips
    ''' the remaining files. With an empty list it stays False. A final page-count check catches a
    ''' merge that lost pages.
    ''' </summary>
    Private Function MergePDFDocs(ByVal listOf As SortedList, ByVal saveTo As String) As Boolean
        Dim outputDoc As PdfSharp.Pdf.PdfDocument = New PdfSharp.Pdf.PdfDocument
        Dim actualPageCount As Integer = 0
        Dim success As Boolean = False
        Try
            For Each filePath As String In listOf.Keys
                Dim singleDoc As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(listOf.Item(filePath), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                For Each singlePage As PdfSharp.Pdf.PdfPage In singleDoc.Pages
                    actualPageCount += 1
                    outputDoc.AddPage(singlePage)
                Next
                singleDoc.Close()
                success = True
            Next
        Catch ex As Exception
            success = False
        End Try
        If success Then
            If outputDoc.PageCount <> actualPageCount Then
                success = False
            End If
        End If
        ' The file is saved even when success is False. A partial file can therefore exist, and
        ' the caller's second attempt writes over it.
        outputDoc.Save(saveTo)
        outputDoc.Close()
        Return success
    End Function
    ''' <summary>
    ''' Returns False only when the airport query fails. An airport whose build fails is left
    ''' unsynced and is tried again on a later run.
    ''' </summary>
    Private Function makeGroups() As Boolean
        'First we add the progress report. Then, we'll get a list of the airports that we need to make charts for
        'After getting the total airport count we'll loop through the airports, getting the charts that we can pass
        'on to pdfGroup for PDF magic.
        AddCreateProgress(0)

        'This SQL statement will return a list of airports that need to be linked charts still. The list will be grouped
        'so that we can loop through the airports producing a single airport chart per airport.
        Dim unsyncedAirportSQL As String = "SELECT DISTINCT [AirportID], [AirportName], [Cities].[CityName], [Cities].[State], [Volume] FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Airports].[synced]=False ORDER BY [AirportID]"
        Dim airportName As Hashtable = New Hashtable
        Dim airportCity As Hashtable = New Hashtable
        Dim airportState As Hashtable = New Hashtable
        Dim airportVolume As Hashtable = New Hashtable
        Dim unsyncedAirportReader As OleDbDataReader
        Dim airportCount As Integer
        Dim loopAirport As Hashtable


        'Get the list of unsynced airports for which we will generate their own charts.
        chartDBCmd = New OleDbCommand()
        chartDBCmd.Connection = chartDBConn
        chartDBCmd.CommandText = unsyncedAirportSQL
        Try
            unsyncedAirportReader = chartDBCmd.ExecuteReader()
            ' Columns are AirportID, AirportName, CityName, State, Volume, each table keyed by
            ' AirportID. A repeated AirportID overwrites the earlier row, and Hashtable does not
            ' keep the ORDER BY order.
            Do While unsyncedAirportReader.Read()
                Dim loopAirportID As String = unsyncedAirportReader.GetString(0)
                airportName.Item(loopAirportID) = unsyncedAirportReader.GetString(1)
                airportCity.Item(loopAirportID) = unsyncedAirportReader.GetString(2)
                airportState.Item(loopAirportID) = unsyncedAirportReader.GetString(3)
                airportVolume.Item(loopAirportID) = unsyncedAirportReader.GetString(4)
            Loop
            unsyncedAirportReader.Close()
        Catch ex As Exception
            If unsyncedAirportReader IsNot Nothing Then unsyncedAirportReader.Close()
            Return False
        End Try

        loopAirport = New Hashtable()
        airportCount = 0
        For Each airportID As String In airportName.Keys
            airportCount = airportCount + 1
            ' The returned list maps a chart title to its file path. The titles become contents
            ' entries and bookmarks, and the paths are opened for merging.
            Dim loopPages As SortedList = mergeDocs(airportID)

            'Check to see if create is necessary. We'll do mergeDocs()
            If loopPages.Count > 0 Then
                'loopPages contains all of the type of charts that we need to make for this airport, but not all of the files.
                loopAirport.Item(airportID) = airportName.Item(airportID)
                Dim createdPDF As String = createContentPDF(loopPages, airportID, airportName.Item(airportID).ToString(), airportCity.Item(airportID).ToString(), airportState.Item(airportID).ToString())

                ' createContentPDF returns Nothing when any chart file cannot be opened, and then
                ' the whole airport is skipped.
                If createdPDF <> Nothing Then
                    'Main loop here to do the page merging. This parts ugly, but it's all we've got now.
                    Dim outputFile As String = My.Settings.AirportSyncDirectory & "\" & airportVolume.Item(airportID).ToString() & "\" & airportState.Item(airportID).ToString() & "__" & airportID & "__" & "[" & airportName.Item(airportID).ToString().Replace("/", "-") & "]" & ".pdf"
                    Dim outputDirectory = Path.GetDirectoryName(outputFile)
                    ' The contents PDF goes into the merge list under the key "!!!!".
                    ' BookmarkPDFDoc looks for that key and puts the Contents bookmark on page 0.
                    loopPages.Item("!!!!") = createdPDF

                    If Not My.Computer.FileSystem.DirectoryExists(outputDirectory) Then
                        My.Computer.FileSystem.CreateDirectory(outputDirectory)
                    End If
                    ' The merge is tried a second time if the first fails. Only a successful merge
                    ' is bookmarked and marks the airport as synced.
                    If MergePDFDocs(loopPages, outputFile) Then
                        BookmarkPDFDoc(outputFile, loopPages, airportID, airportName.Item(airportID).ToString(), airportCity.Item(airportID).ToString(), airportState.Item(airportID).ToString())
                        updateSyncedAirport(airportID, True)
                    ElseIf MergePDFDocs(loopPages, outputFile) Then
                        BookmarkPDFDoc(outputFile, loopPages, airportID, airportName.Item(airportID).ToString(), airportCity.Item(airportID).ToString(), airportState.Item(airportID).ToString())
                        updateSyncedAirport(airportID, True)
                    End If
                    ' The temporary contents file is deleted whether or not either merge worked.
                    deleteFile(createdPDF)
                End If
                AddCreateProgress(1)
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Uses only airports already marked synced, whose PDFs makeGroups has written. It returns
    ''' Nothing only when the query fails, and otherwise returns the HTML path even if no airport
    ''' had pages.
    ''' </summary>
    Private Function makePNG(volumeName As String) As String
        AddCreateProgress(0)

        'Find all the applicable airports first.
        Dim availableAirportSQL As String = "SELECT DISTINCT [AirportID], [AirportName], [Cities].[CityName], [Cities].[State], [Volume] FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Airports].[synced]=True AND [Volume] LIKE @volume + '%' ORDER BY [AirportID] ASC"
        Dim airportName As Hashtable = New Hashtable()
        Dim airportCity As Hashtable = New Hashtable()
        Dim airportCount As Integer
        Dim airportPages As SortedList
        Dim airportState As Hashtable = New Hashtable
        Dim airportVolume As Hashtable = New Hashtable


        chartDBCmd = New OleDbCommand()
        chartDBCmd.Connection = chartDBConn
        chartDBCmd.CommandText = availableAirportSQL
        chartDBCmd.Parameters.Add("volume", OleDbType.VarChar, 255)
        chartDBCmd.Parameters("volume").Value = volumeName

        Dim availableAirportReader As OleDbDataReader = Nothing
        Try
            Dim availableAirportID As String
            availableAirportReader = chartDBCmd.ExecuteReader()
            Do While availableAirportReader.Read()
                availableAirportID = availableAirportReader.GetString(0)
                airportName.Item(availableAirportID) = availableAirportReader.GetString(1)
                airportCity.Item(availableAirportID) = availableAirportReader.GetString(2)
                airportState.Item(availableAirportID) = availableAirportReader.GetString(3)
                airportVolume.Item(availableAirportID) = availableAirportReader.GetString(4)
            Loop
            availableAirportReader.Close()
        Catch ex As Exception
            If availableAirportReader IsNot Nothing Then availableAirportReader.Close()
            Return Nothing
        End Try

        'Now translate the AirportID list into something loopable and perhaps more useful for updates
        airportCount = 0
        Dim workingTempDirectory As String
        Dim outputFile As String
        workingTempDirectory = My.Settings.AirportSyncDirectory & "\temp"
        outputFile = workingTempDirectory & "\" & volumeName & ".html"

        ' The first createHTML call writes the heading and a listing from the full airport table.
        ' Each airport's call below adds its own part, and writeENDHTML closes the file, so these
        ' three must run in this order.
        createHTML(outputFile, airportName, "Approach Plates - " & volumeName & " (" & currentVersion() & ")")

        For Each currentAirport As String In airportName.Keys
            airportCount += 1
            airportPages = mergeDocs(currentAirport)
            If airportPages.Count > 0 Then
                Dim sourceFile As String = My.Settings.AirportSyncDirectory & "\" & airportVolume.Item(currentAirport).ToString() & "\" & airportState.Item(currentAirport).ToString() & "__" & currentAirport & "__" & "[" & airportName.Item(currentAirport).ToString().Replace("/", "-") & "]" & ".pdf"
                ' Reads the per-airport PDF from the path makeGroups wrote.
                createPNG(sourceFile, workingTempDirectory, currentAirport)
                createHTML(outputFile, sourceFile, airportPages, currentAirport, airportName.Item(currentAirport).ToString(), workingTempDirectory)

                AddCreateProgress(1)
            End If
        Next
        writeENDHTML(outputFile)
        Return outputFile
    End Function

    'MOBI Functions go here.
    Public Function createMOBIDoc(HTMLFileDest As String) As Boolean
        ' The progress bar is set up before runMOBI and reset to 0 afterwards, whatever runMOBI
        ' returns.
        SetupCreateProgress(62999)
        AddCreateProgress(0)
        Dim returner As Boolean
        returner = runMOBI(HTMLFileDest)
        SetupCreateProgress(0)
        AddCreateProgress(0)
        Return returner
    End Function

    'PDF Functions go here.
    Public Sub BookmarkPDFDoc(destName As String, pagelist As SortedList, airportID As String, airportName As String, City As String, State As String)

        Dim bIap, bProcedures As PdfSharp.Pdf.PdfOutline
        Dim pageCount As Integer = 1
        Dim TOCPages As Integer = 6

        Dim destinationPDFDoc As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(destName, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
        bProcedures = Nothing
        bIap = Nothing


        'ThisREALLY has to happen before anything else.
        If (pagelist.ContainsKey("!!!!")) Then
            Dim singleDoc As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pagelist.Item("!!!!"), PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
            destinationPDFDoc.Outlines.Add("Contents", destinationPDFDoc.Pages(0), False)
            pagelist.Remove("!!!!")
            pageCount += singleDoc.PageCount
            singleDoc.Close()
        End If

        ' Iterates the same SortedList that MergePDFDocs merged, so the key order matches the page
        ' order. Each file is opened only to read its page count.
        For Each s As String In pagelist.Keys
            Dim singleDoc As PdfSharp.Pdf.PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pagelist.Item(s), PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
            singleDoc.Close()
            'First we try to find the Approach chart
            If s.StartsWith("[IAP]") Then
                If bIap Is Nothing Then
                    bIap = destinationPDFDoc.Outlines.Add("Approaches", destinationPDFDoc.Pages(pageCount - 1), False, PdfSharp.Pdf.PdfOutlineStyle.Regular, PdfSharp.Drawing.XColors.Black)
                End If
                bIap.Outlines.Add(s, destinationPDFDoc.Pages(pageCount - 1), False)
            Else
                If bProcedures Is Nothing Then
                    bProcedures = destinationPDFDoc.Outlines.Add("Procedures", destinationPDFDoc.Pages(pageCount - 1), False, PdfSharp.Pdf.PdfOutlineStyle.Regular, PdfSharp.Drawing.XColors.Black)
                End If
                bProcedures.Outlines.Add(s, destinationPDFDoc.Pages(pageCount - 1), False)
            End If
            pageCount += singleDoc.PageCount
        Next

        'Then we add the approach bookmark to the pdf and save it.
        destinationPDFDoc.Save(destName)

    End Sub
    ''' <summary>
    ''' Draws the contents pages into a new temporary file and returns its path. makeGroups deletes
    ''' that file after merging.
    ''' </summary>
    Public Function createContentPDF(pagelist As SortedList, airportID As String, airportName As String, City As String, State As String) As String
        Dim tmp As String = My.Computer.FileSystem.GetTempFileName()
        Dim l As Integer = 2
        Dim i As Integer = 0

        ' Each contents page is 387 points wide and 594 points tall.
        Dim landscapeHeight As Integer = 594
        Dim landscapeWidth As Integer = 387
        Dim brochureSheet As PdfSharp.Pdf.PdfDocument = New PdfSharp.Pdf.PdfDocument()
        Dim page As PdfSharp.Pdf.PdfPage = brochureSheet.AddPage()

        page.Width = landscapeWidth
        page.Height = landscapeHeight
        Dim gfx As PdfSharp.Drawing.XGraphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
        Dim font As PdfSharp.Drawing.XFont = New PdfSharp.Drawing.XFont("Courier New", 10, PdfSharp.Drawing.XFontStyle.Regular)
        Dim titleFont As PdfSharp.Drawing.XFont = New PdfSharp.Drawing.XFont("Courier New", 14, PdfSharp.Drawing.XFontStyle.Bold)
        Dim smallTitleFont As PdfSharp.Drawing.XFont = New PdfSharp.Drawing.XFont("Courier New", 12, PdfSharp.Drawing.XFontStyle.Regular)

        gfx.DrawString(airportName & " (" & airportID & ")", titleFont, PdfSharp.Drawing.XBrushes.Black, New PdfSharp.Drawing.XRect(0, 20, page.Width, page.Height), PdfSharp.Drawing.XStringFormats.TopCenter)
        gfx.DrawString(City & ", " & State, smallTitleFont, PdfSharp.Drawing.XBrushes.Black, New PdfSharp.Drawing.XRect(0, 20 + titleFont.Height, page.Width, page.Height), PdfSharp.Drawing.XStringFormats.TopCenter)
        gfx.DrawString("_".PadRight(60, "_"c), smallTitleFont, PdfSharp.Drawing.XBrushes.Black, New PdfSharp.Drawing.XRect(0, 20 + titleFont.Height + smallTitleFont.Height, page.Width, page.Height), PdfSharp.Drawing.XStringFormats.TopCenter)

        ' Rows 0 to 5 of the first page hold the title, city and rule, so entries start at row 6.
        i = 6
        ' l is the page number printed for the first chart, and each entry adds that file's page
        ' count. "\" is integer division, so the 44 entries below the title on the first page and
        ' every further 50 add one contents page.
        l = (1 + (((pagelist.Keys.Count + i) \ 50)) + 1)

        For Each s As String In pagelist.Keys
            Dim tocEntry As String = (pagelist.IndexOfKey(s) + 1) & ". " + s
            Dim right As String = l.ToString()
            Dim singleDoc As PdfSharp.Pdf.PdfDocument = Nothing
            Try
                singleDoc = PdfSharp.Pdf.IO.PdfReader.Open(pagelist.Item(s), PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
            Catch ex As Exception
                ' The chart file that cannot be read is deleted so that a later sync can fetch it
                ' again. Returning Nothing makes makeGroups skip the airport.
                deleteFile(pagelist.Item(s).ToString())
                Return Nothing
            End Try

            ' Pads with dots so that the entry plus the page number makes 60 characters, for
            ' example a 58-character entry followed by "12". An entry that is already longer gets
            ' no dots.
            tocEntry = tocEntry.PadRight(60 - right.Length(), "."c)
            tocEntry = tocEntry & right
            l += singleDoc.PageCount
            singleDoc.Close()
            gfx.DrawString(tocEntry, font, PdfSharp.Drawing.XBrushes.Black, 15, 25 + (i * font.GetHeight()))
            i += 1
            ' After row 49 a new page is started with the same size, and its rows count again from
            ' 0.
            If i = 50 Then
                page = brochureSheet.AddPage()
                page.Width = landscapeWidth
                page.Height = landscapeHeight
                gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page)
                i = 0
            End If
        Next

        brochureSheet.Save(tmp)
        Return tmp
    End Function

    'Background Worker
    Private Sub OnDownloaderWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim saveToName As String = ""
        Dim pdfName As String = ""
        Try
            saveToName = downloadList.Keys(0).ToString()
            pdfName = downloadList.Item(saveToName).ToString()
            downloadList.Remove(saveToName)
        Catch ex As Exception

        End Try
        ' This Release runs even when taking the entry failed, which lets the queue's second
        ' WaitOne go on to start the next worker.
        _poolDownload.Release()

        ' _poolDownloadQueue limits how many downloads run at the same time.
        _poolDownloadQueue.WaitOne()
        Try
            ' The target folder is SyncDirectory plus the folder part of the entry's relative
            ' name.
            Dim d As String = My.Settings.SyncDirectory + "\" + System.IO.Path.GetDirectoryName(saveToName)
            If Not My.Computer.FileSystem.DirectoryExists(d) Then
                My.Computer.FileSystem.CreateDirectory(d)
            End If
            AddSyncProgress(0)

            ' On success, the database update and the progress step run under _poolSync. The
            ' update gets only the file name and the current TPPSyncVersion, and an error in it is
            ' ignored.
            If downloadChart(pdfName, saveToName, My.Settings.TPPSyncVersion) = True Then
                'If download works, we update the chart, then we AddSyncProgress(1) and release the semaphore
                _poolSync.WaitOne()
                Try
                    updateDownloadedChart(Path.GetFileName(saveToName), My.Settings.TPPSyncVersion)
                Catch ex As Exception

                End Try
                AddSyncProgress(1)
                _poolSync.Release()
            Else
                'If download fails, we add back to the list of unsucessful downloads
                _poolDownload.WaitOne()
                downloadList.Item(saveToName) = pdfName
                _poolDownload.Release()
            End If
        Catch ex As Exception

        End Try

        _poolDownloadQueue.Release()
        ' Lowered last, after the slot is freed. The queue and OnEverythingWork both poll this
        ' count.
        Interlocked.Decrement(activeDownloads)

    End Sub
    ''' <summary>
    ''' Throws on the ToString call if it is started without an argument.
    ''' </summary>
    Private Sub OnDownloadWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        'e.Argument should be the filename that we attempt to download.
        downloadNeeded(e.Argument.ToString())
    End Sub
    ''' <summary>
    ''' The argument must be an ArrayList of source PDF, working folder and airport ID, matching the
    ''' order of createPNG's parameters. Releasing _poolPRCQueue means whoever started this worker
    ''' must already have taken that semaphore.
    ''' </summary>
    Private Sub OnPNGWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        'releasemain semaphore to allow for another item to be created. Is this really worker specific, I guess it is since it has different data...
        createPNG(DirectCast(e.Argument, ArrayList).Item(0).ToString(), DirectCast(e.Argument, ArrayList).Item(1).ToString(), DirectCast(e.Argument, ArrayList).Item(2).ToString())
        AddCreateProgress(1)
        _poolPRCQueue.Release()
    End Sub

    ''' <summary>
    ''' Closes the database connection when the form closes.
    ''' </summary>
    Private Sub Form1_Closing(sender As Object, e As System.EventArgs) Handles Me.FormClosing
        closeConn()
    End Sub
End Class
