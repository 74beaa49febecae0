Imports System.Net.Sockets
Imports System.Reflection
Imports Mono.Data.Sqlite

''' <summary>
''' Runs Form1 as the program does, against the sites' stand-in on a copy of the sample site
''' (reached through http_proxy) and a new database, with its own directories.
''' </summary>
Public Module Harness
    Public ReadOnly Property Work As String = Path.Combine(Path.GetTempPath(), "NACOChartSync.Tests")
    Public ReadOnly Property Site As String = Path.Combine(Work, "site")
    Public ReadOnly Property SyncDir As String = Path.Combine(Work, "sync")
    Public ReadOnly Property OutputDir As String = Path.Combine(Work, "out")
    Public ReadOnly Property Messages As New List(Of String)
    Private server As TcpListener
    Private watcher As Threading.Timer

    ''' <summary>A fresh sample site, database, settings and directories.</summary>
    Public Sub Reset()
        If server Is Nothing Then
            server = WebSites.Start(New Uri(Environment.GetEnvironmentVariable("http_proxy")).Port, Site)
            watcher = New Threading.Timer(AddressOf AnswerMessageBoxes, Nothing, 100, 100)
        End If
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site"), Site)
        File.Delete(DatabaseFile)
        ' The settings of a new user: test.sh keeps the run's settings in a folder of its own.
        Dim settingsStore As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        If settingsStore.StartsWith(Path.GetTempPath()) AndAlso Directory.Exists(settingsStore) Then
            Directory.Delete(settingsStore, True)
            My.MySettings.Default.Reload()
        Else
            My.MySettings.Default.Reset()
        End If
        My.MySettings.Default.SyncDirectory = SyncDir
        My.MySettings.Default.AirportSyncDirectory = OutputDir
        SyncLock Messages
            Messages.Clear()
        End SyncLock
    End Sub

    Private Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file As String In Directory.GetFiles(source)
            IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each folder As String In Directory.GetDirectories(source)
            CopyFolder(folder, Path.Combine(target, Path.GetFileName(folder)))
        Next
    End Sub

    Public ReadOnly Property DatabaseFile As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "NACOChartDB.mdb")
        End Get
    End Property

    ''' <summary>Opens the window as the program does; its Load reads the update file.</summary>
    Public Function StartProgram() As Form1
        Dim window As New Form1()
        window.Show()
        Pump(Function() True)
        Return window
    End Function

    Public Sub CloseProgram(ByVal window As Form1)
        If Not window.IsDisposed Then window.Close()
        Pump(Function() True)
    End Sub

    ''' <summary>Handles the window's messages until the condition holds (two minutes at most).</summary>
    Public Sub Pump(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 120)
        Dim limit As Date = Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
            Application.DoEvents()
            If condition() Then Return
        Loop While Now < limit
        Assert.Fail("Timed out waiting")
    End Sub

    Public Function Worker(ByVal window As Form1, ByVal name As String) As ComponentModel.BackgroundWorker
        Return CType(GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window), ComponentModel.BackgroundWorker)
    End Function

    ''' <summary>Waits until the window's workers and downloads are all done.</summary>
    Public Sub WaitIdle(ByVal window As Form1)
        Dim names As String() = {"dbWorker", "syncWorker", "queueDownloadWorker", "createWorker", "everythingWorker"}
        Pump(Function() names.All(Function(n) Worker(window, n) Is Nothing OrElse Not Worker(window, n).IsBusy) AndAlso CInt(GetType(Form1).GetField("activeDownloads", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window)) = 0)
        Threading.Thread.Sleep(200)
        Pump(Function() True)
    End Sub

    ''' <summary>Clicks a link as the user does.</summary>
    Public Sub ClickLink(ByVal link As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Pump(Function() True)
    End Sub

    ''' <summary>Reads and dismisses every message box, from any thread.</summary>
    Private Sub AnswerMessageBoxes(ByVal state As Object)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible AndAlso box.IsHandleCreated Then
                Dim text As String = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                SyncLock Messages
                    If Not Messages.Contains(text) Then Messages.Add(text)
                End SyncLock
                box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
            End If
        Next
    End Sub

    Public Function MessageShown(ByVal text As String) As Boolean
        SyncLock Messages
            Return Messages.Contains(text)
        End SyncLock
    End Function

    ''' <summary>The first column of each row the query gives, read straight from the database file.</summary>
    Public Function Query(ByVal sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using connection As New SqliteConnection("Data Source=" & DatabaseFile)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                Using reader As SqliteDataReader = command.ExecuteReader()
                    Do While reader.Read()
                        rows.Add(Convert.ToString(reader.GetValue(0)))
                    Loop
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>Rewrites a file of the sample site.</summary>
    Public Sub EditSite(ByVal relativePath As String, ByVal edit As Func(Of String, String))
        Dim file As String = Path.Combine(Site, relativePath)
        IO.File.WriteAllText(file, edit(IO.File.ReadAllText(file)))
    End Sub

    Public Const UpdateFile As String = "updates.example/data/chartsync.xml"
    Public Const Metafile As String = "charts.example/tpp/2613/d-tpp_Metafile.xml"

    Public Function FilesUnder(ByVal folder As String) As String()
        If Not Directory.Exists(folder) Then Return {}
        Return Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(folder.Length + 1)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function
End Module
