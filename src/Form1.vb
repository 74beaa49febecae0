Imports System
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports System.XML
Imports System.Data.OleDb
Imports System.Threading
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim total As Integer = 0 'used for progress
    Private chartDBConnStr As String = "" 'this will hold the connection string to whatever MS access DB is used for syncing
    Private chartDBCmd As OleDbCommand 'database command object
    Private lastState As String 'stores the last state we downloaded or looked @ (this is to speed up the download process)
    Private lastCity As String 'stores the last city we downloaded or looked @ (this is to speed up the download process)
    ''' <summary>
    ''' A BackgroundWorker throws an InvalidOperationException if RunWorkerAsync is called while it
    ''' is still busy, so each worker can run only one job at a time.
    ''' </summary>
    Private syncWorker As BackgroundWorker
    Private dbWorker As BackgroundWorker
    Private createWorker As BackgroundWorker
    Private queueDownloadWorker As BackgroundWorker
    Private everythingWorker As BackgroundWorker
    ''' <summary>
    ''' These semaphores are Shared, so every Form1 instance in the process uses the same four, not
    ''' one set per form.
    ''' </summary>
    Private Shared _poolSync As Threading.Semaphore
    Private Shared _poolDownload As Threading.Semaphore
    Private Shared _poolDownloadQueue As Threading.Semaphore
    Private Shared _poolPRCQueue As Threading.Semaphore
    ''' <summary>
    ''' A SortedList keeps its entries ordered by key and throws an ArgumentException on a duplicate
    ''' key, so each queued entry needs a distinct key.
    ''' </summary>
    Private downloadList As SortedList = New SortedList
    Private activeDownloads As Integer = 0
    Private maxDownloads As Integer = 100
    Private maxPRCThreads As Integer = 1 'how many threads can be generating PRC files @ a given time
    Private updateLocation As String = "http://updates.example/data/chartsync.xml" 'base URL where update files are stored
    Private runningDownloads As Integer = 0 'number of downloads that are running, used to determine how many times we need to fire semaphore
    ''' <summary>
    ''' The path is built from the executable's own folder, so it does not depend on the current
    ''' working directory.
    ''' </summary>
    Private mobiEXE As String = My.Application.Info.DirectoryPath & "\Resources\mobigen.exe" 'location of mobigen.exe
    Private createMOBI As Boolean = False 'determines whether or not MOBI files will be created with PRC files

    ''' <summary>
    ''' The WithEvents control fields below start as Nothing, so any code that touches a control has
    ''' to run after InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            ' When disposing is False the call comes from the finalizer, and other managed objects
            ' must not be touched then.
            If disposing Then
                ' The components container can be Nothing when the form holds no components, and
                ' this check avoids a NullReferenceException in that case.
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one moves its Handles-clause
    ''' event handlers to the new instance.
    ''' </summary>
    Friend WithEvents btnUpdateDatabase As System.Windows.Forms.Button
    Friend WithEvents prgState As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents boxDBUpdate As System.Windows.Forms.GroupBox
    Friend WithEvents boxTasks As System.Windows.Forms.GroupBox
    Friend WithEvents lblSync As System.Windows.Forms.LinkLabel
    Friend WithEvents lblDatabase As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents lblSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents boxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkNW As System.Windows.Forms.CheckBox
    Friend WithEvents chkNC As System.Windows.Forms.CheckBox
    Friend WithEvents chkEC As System.Windows.Forms.CheckBox
    Friend WithEvents chkAK As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents chkNE As System.Windows.Forms.CheckBox
    Friend WithEvents chkPC As System.Windows.Forms.CheckBox
    Friend WithEvents chkSW As System.Windows.Forms.CheckBox
    Friend WithEvents chkSC As System.Windows.Forms.CheckBox
    Friend WithEvents chkSE As System.Windows.Forms.CheckBox
    Friend WithEvents boxSync As System.Windows.Forms.GroupBox
    Friend WithEvents btnSync As System.Windows.Forms.Button
    Friend WithEvents btnBrowseSync As System.Windows.Forms.Button
    Friend WithEvents txtSyncDir As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents prgSync As System.Windows.Forms.ProgressBar
    Friend WithEvents lblRegion As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCreate As System.Windows.Forms.LinkLabel
    Friend WithEvents boxCreate As System.Windows.Forms.GroupBox
    Friend WithEvents lblAirport As System.Windows.Forms.Label
    Friend WithEvents lblCreateProgress As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents prgCreate As System.Windows.Forms.ProgressBar
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnBrowseCreate As System.Windows.Forms.Button
    Friend WithEvents txtOutputDir As System.Windows.Forms.TextBox
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents lblEverything As System.Windows.Forms.LinkLabel
    Friend WithEvents boxDirectories As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDirectories As System.Windows.Forms.LinkLabel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents boxWelcome As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblTPPSyncVersion As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblHomePage As System.Windows.Forms.LinkLabel


#End Region

End Class
