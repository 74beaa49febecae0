' Drives a window whose link labels switch which panel is shown, whose buttons start background
' workers, and whose Invoke-based helpers let those workers update progress bars and labels from
' other threads. The nested gsapi class calls the Ghostscript DLL to render each PDF page to a
' PNG. It pins the argument strings and keeps the stdio callbacks alive for the whole native call.
' The createHTML overloads build one HTML file in a fixed order. The Hashtable overload creates
' the file and writes the index, the per-airport overloads append headings, links and image tags
' pointing at those PNGs, and writeENDHTML closes the markup. runMOBI then passes the finished
' file to an external program.
Option Explicit On
Imports System.ComponentModel
Imports System.Xml
Imports System.Deployment.Application
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports System.Drawing.Imaging


Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Partial Public Class gsapi
        ' API declarations

        ''' <summary>
        ''' The form of the stdin, stdout and stderr callbacks that gsapi_set_stdio takes.
        ''' </summary>
        Public Delegate Function StdioCallBack(ByVal intGSInstanceHandle As IntPtr, ByVal strz As IntPtr, ByVal intBytes As Integer) As Integer

        ''' <summary>
        ''' What gsapi_revision fills: the product and copyright strings, the revision and its date.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure GS_Revision
            Public strProduct As IntPtr
            Public strCopyright As IntPtr
            Public intRevision As Integer
            Public intRevisionDate As Integer
        End Structure

        ''' <summary>
        ''' RtlMoveMemory copies a raw block of bytes between two native addresses. The byte count
        ''' is passed as an IntPtr so that it is pointer-sized.
        ''' </summary>
        Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal dest As IntPtr, ByVal source As IntPtr, ByVal bytes As IntPtr)

        Public Declare Function gsapi_revision Lib "gsdll32.dll" (ByRef pGSRevisionInfo As GS_Revision, ByVal intLen As Integer) As Integer

        ''' <summary>
        ''' Ghostscript writes the new instance handle back through the ByRef argument. A return of
        ''' 0 means the instance was created, and ConvertFile only goes on in that case.
        ''' </summary>
        Public Declare Function gsapi_new_instance Lib "gsdll32.dll" (ByRef lngGSInstance As IntPtr, ByVal lngCallerHandle As IntPtr) As Integer

        Public Declare Function gsapi_set_stdio Lib "gsdll32.dll" (ByVal lngGSInstance As IntPtr, ByVal gsdll_stdin As StdioCallBack, ByVal gsdll_stdout As StdioCallBack, ByVal gsdll_stderr As StdioCallBack) As Integer
        ''' <summary>
        ''' lngArguments is the address of a pinned array of pointers, each pointing at a pinned,
        ''' zero-terminated ANSI string. It follows the argc/argv layout of a C main.
        ''' </summary>
        Public Declare Function gsapi_init_with_args Lib "gsdll32.dll" (ByVal lngGSInstance As IntPtr, ByVal lngArgumentCount As Integer, ByVal lngArguments As IntPtr) As Integer
        Public Declare Function gsapi_run_file Lib "gsdll32.dll" (ByVal lngGSInstance As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileName As String, ByVal intErrors As Integer, ByVal intExitCode As Integer) As Integer
        Public Declare Function gsapi_exit Lib "gsdll32.dll" (ByVal lngGSInstance As IntPtr) As Integer
        Public Declare Sub gsapi_delete_instance Lib "gsdll32.dll" (ByVal lngGSInstance As IntPtr)


        ''' <summary>
        ''' Ghostscript calls this when it wants input. It reads one character from the console and
        ''' copies it as a single byte into the native buffer at strz. The return value tells
        ''' Ghostscript how many bytes were supplied: 1 normally, and 0 when the buffer has no room
        ''' or the console is at end of input.
        ''' </summary>
        Public Function gsdll_stdin(ByVal intGSInstanceHandle As IntPtr, ByVal strz As IntPtr, ByVal intBytes As Integer) As Integer

            ' Since Visual Basic cannot handle DZ strings, we receive
            ' a pointer to the buffer where we will store the data we
            ' provide to Ghostscript.

            ' Note: the buffer is of length given in intBytes.
            If intBytes = 0 Then
                gsdll_stdin = 0
                Exit Function

            Else
                ' Read blocks when we do not yet have a full line available.
                Dim byteChar As Integer
                byteChar = System.Console.Read()

                'EOF
                If byteChar = -1 Then
                    gsdll_stdin = 0
                    Exit Function
                End If

                Dim outByte As Byte
                outByte = System.Convert.ToByte(byteChar)


                ' The byte is pinned so that it has a fixed address that CopyMemory can read from.
                ' The handle is freed as soon as the single byte has been copied.
                Dim gcHandle As GCHandle = GCHandle.Alloc(outByte, GCHandleType.Pinned)
                Dim pByte As IntPtr = gcHandle.AddrOfPinnedObject()

                CopyMemory(strz, pByte, 1)
                pByte = IntPtr.Zero

                gcHandle.Free()

                gsdll_stdin = 1

            End If
            'Ghostscript is expecting an integer value indicating the amount of data returned in 'pointer
        End Function


        ''' <summary>
        ''' Ghostscript calls this with intBytes bytes of output at strz. They are copied into a
        ''' pinned managed array, each byte is turned into a character with Chr, and the text goes
        ''' straight to the console. Returning intBytes tells Ghostscript the whole block was
        ''' consumed.
        ''' </summary>
        Public Function gsdll_stdout(ByVal intGSInstanceHandle As IntPtr, ByVal strz As IntPtr, ByVal intBytes As Integer) As Integer

            ' We provide data to stdout without buffering.
            Dim byteArray(intBytes) As Byte
            Dim gcHandle As GCHandle = GCHandle.Alloc(byteArray, GCHandleType.Pinned)
            Dim pByte As IntPtr = gcHandle.AddrOfPinnedObject()


            CopyMemory(pByte, strz, intBytes)
            pByte = IntPtr.Zero

            gcHandle.Free()

            Dim s As String
            s = Nothing

            ' Only indices 0 to intBytes - 1 are used, so the extra element that VB allocates in
            ' byteArray(intBytes) is never read. When intBytes is 0 the loop does not run, and
            ' Console.Write receives Nothing.
            For i As Integer = 0 To intBytes - 1
                s += Chr(byteArray(i))

            Next

            Console.Write(s)
            gsdll_stdout = intBytes


        End Function

        ''' <summary>
        ''' Error output shares the stdout path, so both streams end up interleaved on the same
        ''' console.
        ''' </summary>
        Public Function gsdll_stderr(ByVal intGSInstanceHandle As IntPtr, ByVal strz As IntPtr, ByVal intBytes As Integer) As Integer

            gsdll_stderr = gsdll_stdout(intGSInstanceHandle, strz, intBytes)
        End Function

        ''' <summary>
        ''' Renders each page of the PDF with Ghostscript into PNG files named airportID1.png,
        ''' airportID2.png, ... in destDir. Returns True when Ghostscript ran without an error.
        ''' </summary>
        Public Function ConvertFile(ByVal filename As String, ByVal destDir As String, ByVal airportID As String) As Boolean
            ' The first entry stands in for argv[0], which Ghostscript skips. %d in the output
            ' name is replaced by the page number. With destDir C:\out and airportID ABC, a
            ' three-page PDF gives C:\out\ABC1.png, ABC2.png and ABC3.png. The pages are rendered
            ' at 150 dpi in 24-bit colour.
            Dim args As String() = {"ConvertFile", "-dNOPAUSE", "-dBATCH", "-dSAFER", "-sDEVICE=png16m", "-r150", "-sOutputFile=" & destDir & "\" & airportID & "%d.png", filename}
            Dim argHandles(args.Length - 1) As GCHandle
            Dim argPointers(args.Length - 1) As IntPtr
            For i As Integer = 0 To args.Length - 1
                ' Ghostscript opens the files itself, so the path separators are the system's.
                argHandles(i) = GCHandle.Alloc(StringToAnsiZ(args(i).Replace("\"c, Path.DirectorySeparatorChar)), GCHandleType.Pinned)
                argPointers(i) = argHandles(i).AddrOfPinnedObject()
            Next
            ' The pointer array is pinned as well, because native code reads it as a contiguous
            ' argv block while gsapi_init_with_args runs.
            Dim pointersHandle As GCHandle = GCHandle.Alloc(argPointers, GCHandleType.Pinned)
            ' The delegates are kept in locals, and GC.KeepAlive in Finally stops them from being
            ' collected while native code can still call through them.
            Dim stdinCallback As New StdioCallBack(AddressOf gsdll_stdin)
            Dim stdoutCallback As New StdioCallBack(AddressOf gsdll_stdout)
            Dim stderrCallback As New StdioCallBack(AddressOf gsdll_stderr)
            Dim instance As IntPtr = IntPtr.Zero
            ' result starts at -1, so if gsapi_new_instance fails the function returns False
            ' without calling into Ghostscript again.
            Dim result As Integer = -1
            Try
                If gsapi_new_instance(instance, IntPtr.Zero) = 0 Then
                    gsapi_set_stdio(instance, stdinCallback, stdoutCallback, stderrCallback)
                    ' With -dBATCH and -dNOPAUSE, Ghostscript renders the whole file during
                    ' initialisation, so no separate gsapi_run_file call is needed.
                    result = gsapi_init_with_args(instance, args.Length, pointersHandle.AddrOfPinnedObject())
                    ' gsapi_exit must come before gsapi_delete_instance, which releases the
                    ' instance handle.
                    gsapi_exit(instance)
                    gsapi_delete_instance(instance)
                End If
            Finally
                ' Finally frees every pinned handle even when a native call throws, so no buffers
                ' stay pinned.
                pointersHandle.Free()
                For Each argHandle As GCHandle In argHandles
                    argHandle.Free()
                Next
                GC.KeepAlive(stdinCallback)
                GC.KeepAlive(stdoutCallback)
                GC.KeepAlive(stderrCallback)
            End Try
            ' -101 is Ghostscript's quit code, which it gives after a run that ends normally.
            Return result = 0 OrElse result = -101
        End Function

        ''' <summary>
        ''' Builds a zero-terminated byte string with one byte per character, taken from Asc. ReDim
        ''' byteArray(lngLength + 1) allocates lngLength + 2 bytes, so "ab" becomes 97, 98, 0, 0.
        ''' The extra zero is harmless.
        ''' </summary>
        Public Function StringToAnsiZ(ByVal str As String) As Byte()
            Dim i As Integer
            Dim lngLength As Integer
            Dim b As Byte
            Dim byteArray As Byte()

            lngLength = Len(str)
            ReDim byteArray(lngLength + 1)

            For i = 0 To lngLength - 1
                b = Asc(Mid$(str, i + 1, 1))
                byteArray(i) = b
            Next i

            byteArray(lngLength) = 0

            Return byteArray
        End Function


    End Class


    ''' <summary>
    ''' Downloads the configured sync file into a temporary file and, on success, hands it to
    ''' processXML. A failed download only shows a message. In both cases progress 0 is reported and
    ''' the temporary file is deleted.
    ''' </summary>
    Private Sub updateDB()
        Dim syncfile As String = My.Settings.TPPSyncLocation
        Dim outputFile As String
        outputFile = My.Computer.FileSystem.GetTempFileName()


        If downloadFile(syncfile, outputFile, True) Then
            'Re-read XML into database (import updates)
            processXML(outputFile)
        Else
            MsgBox("Version " & My.Settings.TPPSyncVersion & " could not be downloaded", vbCritical, "Download META Failed")
        End If

        dbWorker.ReportProgress(0)
        'Now delete the file
        deleteFile(outputFile)
    End Sub


    ''' <summary>
    ''' Each link-label handler hides all the other panels and shows only its own, so exactly one
    ''' panel is visible after the click.
    ''' </summary>
    Private Sub lblDatabase_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblDatabase.LinkClicked
        boxWelcome.Visible = False
        boxDirectories.Visible = False
        boxSettings.Visible = False
        boxSync.Visible = False
        boxCreate.Visible = False
        boxDBUpdate.Visible = True
    End Sub

    Private Sub lblSettings_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblSettings.LinkClicked
        boxWelcome.Visible = False
        boxDirectories.Visible = False
        boxDBUpdate.Visible = False
        boxSync.Visible = False
        boxCreate.Visible = False
        boxSettings.Visible = True

    End Sub


    Private Sub lblSync_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblSync.LinkClicked
        boxWelcome.Visible = False
        boxDirectories.Visible = False
        boxDBUpdate.Visible = False
        boxSettings.Visible = False
        boxCreate.Visible = False
        boxSync.Visible = True
    End Sub

    ''' <summary>
    ''' The bar is set to marquee while the sync runs. The IsBusy check stops a second click from
    ''' starting the worker again while it is still running.
    ''' </summary>
    Private Sub btnSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSync.Click
        If Not syncWorker.IsBusy Then
            prgSync.Style = System.Windows.Forms.ProgressBarStyle.Marquee
            syncWorker.RunWorkerAsync()

        End If

    End Sub

    Private Delegate Sub ChangedownloadProgressBarHandler(ByVal percentage As Integer)

    Private Sub OndownloadProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' Invoke runs the update on the UI thread and blocks the reporting thread until the update
        ' finishes.
        Invoke(New ChangedownloadProgressBarHandler(AddressOf ChangedownloadProgressBar), _
                      New Object() {e.ProgressPercentage})
    End Sub
    ' This function runs in the UI thread, the Invoke method ensures that
    Private Sub ChangedownloadProgressBar(ByVal percentage As Integer)
        prgSync.Value = percentage
    End Sub

    Private Delegate Sub ChangeEverythingProgressHandler(ByVal onStep As Integer)

    Private Sub OnEverythingProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Invoke(New ChangeEverythingProgressHandler(AddressOf ChangeEverythingProgress), New Object() {e.ProgressPercentage})
    End Sub

    ''' <summary>
    ''' Step 0 restores the welcome panel and re-enables every navigation link. Steps 1, 2 and 3
    ''' lock the links and show the database, sync or create panel. Any other non-zero step only
    ''' locks the links and leaves the current panel in place.
    ''' </summary>
    Private Sub ChangeEverythingProgress(ByVal onStep As Integer)
        If onStep = 0 Then
            boxWelcome.Visible = True
            boxDBUpdate.Visible = False
            boxSync.Visible = False
            boxCreate.Visible = False
            boxSettings.Visible = False
            boxDirectories.Visible = False
            lblDatabase.Enabled = True
            lblSync.Enabled = True
            lblCreate.Enabled = True
            lblSettings.Enabled = True
            lblDirectories.Enabled = True
        Else
            lblDatabase.Enabled = False
            lblSync.Enabled = False
            lblCreate.Enabled = False
            lblSettings.Enabled = False
            lblDirectories.Enabled = False
            If onStep = 1 Then
                boxDBUpdate.Visible = True
                boxWelcome.Visible = False
                boxSync.Visible = False
                boxCreate.Visible = False
                boxSettings.Visible = False
                boxDirectories.Visible = False

            ElseIf onStep = 2 Then
                boxDBUpdate.Visible = False
                boxWelcome.Visible = False
                boxSync.Visible = True
                boxCreate.Visible = False
                boxSettings.Visible = False
                boxDirectories.Visible = False
            ElseIf onStep = 3 Then
                boxDBUpdate.Visible = False
                boxWelcome.Visible = False
                boxSync.Visible = False
                boxCreate.Visible = True
                boxSettings.Visible = False
                boxDirectories.Visible = False

            End If
        End If
    End Sub

    Private Delegate Sub ChangeSyncProgressBarHandler(ByVal percentage As Integer)

    Private Sub OnSyncProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Invoke(New ChangeSyncProgressBarHandler(AddressOf ChangeSyncProgressBar), _
                      New Object() {e.ProgressPercentage})
    End Sub
    ' This function runs in the UI thread, the Invoke method ensures that
    Private Sub ChangeSyncProgressBar(ByVal percentage As Integer)
        prgSync.Value = percentage
    End Sub

    Private Delegate Sub ChangeDBProgressBarHandler(ByVal percentageState As Integer)

    ''' <summary>
    ''' Marshals database progress reports to ChangeDBProgressBar on the UI thread.
    ''' </summary>
    Private Sub OnDBProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Invoke(New ChangeDBProgressBarHandler(AddressOf ChangeDBProgressBar), _
                      New Object() {e.ProgressPercentage})
    End Sub
    ' This function runs in the UI thread, the Invoke method ensures that
    Private Sub ChangeDBProgressBar(ByVal percentageState As Integer)

        ' Progress is only applied while the bar is below its maximum, and the related links and
        ' the update button stay disabled meanwhile. The first report that arrives once the bar is
        ' at Maximum re-enables them and resets the bar to 0. With Maximum 100, the call at 100
        ' unlocks the controls and does not set a new value.
        If prgState.Value < prgState.Maximum Then

            lblSync.Enabled = False
            lblCreate.Enabled = False
            btnUpdateDatabase.Enabled = False

            prgState.Value = percentageState
        Else
            lblSync.Enabled = True
            lblCreate.Enabled = True
            btnUpdateDatabase.Enabled = True
            prgState.Value = 0
        End If
    End Sub

    Private Sub btnBrowseSync_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowseSync.Click
        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()

        If (result = DialogResult.OK) Then
            txtSyncDir.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub


    Private Sub boxDBUpdate_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles boxDBUpdate.Enter

    End Sub

    Private Delegate Sub SetVolumeCallback(ByVal [text] As String)

    ''' <summary>
    ''' If called from a worker thread, it re-invokes itself on the UI thread. The text is appended
    ''' after a space, so repeated calls build up a list in lblRegion that is only cleared by
    ''' AddSyncProgress when it finishes.
    ''' </summary>
    Private Sub SetVolume(ByVal [text] As String)


        If Me.lblRegion.InvokeRequired Then

            Dim d As New SetVolumeCallback(AddressOf SetVolume)
            Me.Invoke(d, New Object() {[text]})
        Else
            Me.lblRegion.Text = Me.lblRegion.Text & " " & [text]

        End If

    End Sub


    Private Delegate Sub SetupSyncProgressCallback(ByVal [int] As Integer)

    ''' <summary>
    ''' Resets the bar to 0 and sets Maximum to the number of steps that will follow. Call it before
    ''' AddSyncProgress so that the done test there compares against the right Maximum.
    ''' </summary>
    Private Sub SetupSyncProgress(ByVal [int] As Integer)


        If Me.prgSync.InvokeRequired Then

            Dim d As New SetupSyncProgressCallback(AddressOf SetupSyncProgress)
            Me.Invoke(d, New Object() {[int]})
        Else
            Me.prgSync.Value = 0
            Me.prgSync.Minimum = 0
            Me.prgSync.Step = 1
            Me.prgSync.Maximum = [int]


        End If

    End Sub

    Private Delegate Sub SetupCreateProgressCallback(ByVal [int] As Integer)

    Private Sub SetupCreateProgress(ByVal [int] As Integer)


        If Me.prgCreate.InvokeRequired Then

            Dim d As New SetupCreateProgressCallback(AddressOf SetupCreateProgress)
            Me.Invoke(d, New Object() {[int]})
        Else
            Me.prgCreate.Value = 0
            Me.prgCreate.Minimum = 0
            Me.prgCreate.Step = 1
            Me.prgCreate.Maximum = [int]


        End If

    End Sub

    Private Delegate Sub AddSyncCallback(ByVal [int] As Integer)

    ''' <summary>
    ''' Each call adds [int] to the bar and shows "value/maximum" while the controls stay locked.
    ''' Once Value reaches Maximum - 1, the next call unlocks the controls and clears the labels and
    ''' the bar instead of adding. With Maximum 10 and steps of 1: 8 becomes 9 and shows "9/10", and
    ''' the following call resets to 0.
    ''' </summary>
    Private Sub AddSyncProgress(ByVal [int] As Integer)

        If Me.prgSync.InvokeRequired Then

            Dim d As New AddSyncCallback(AddressOf AddSyncProgress)
            Me.Invoke(d, New Object() {[int]})
        Else
            If ((Me.prgSync.Value < Me.prgSync.Maximum - 1)) Then
                Me.prgSync.Style = Windows.Forms.ProgressBarStyle.Continuous
                lblDatabase.Enabled = False
                lblSettings.Enabled = False
                lblCreate.Enabled = False
                lblDirectories.Enabled = False
                btnSync.Enabled = False

                Me.prgSync.Value = Me.prgSync.Value + [int]
                Me.lblProgress.Text = Me.prgSync.Value.ToString() & "/" & Me.prgSync.Maximum.ToString()
            Else
                Me.prgSync.Style = Windows.Forms.ProgressBarStyle.Continuous
                lblDatabase.Enabled = True
                lblSettings.Enabled = True
                lblCreate.Enabled = True
                lblDirectories.Enabled = True
                btnSync.Enabled = True
                Me.lblProgress.Text = ""
                Me.lblRegion.Text = ""
                Me.prgSync.Value = 0
            End If


        End If

    End Sub

    Private Delegate Sub SetSyncCallback(ByVal [int] As Integer)

    ''' <summary>
    ''' Sets the bar from a remaining count rather than a done count. With Maximum 50 and 20 items
    ''' left, Value becomes 30.
    ''' </summary>
    Private Sub SetSyncProgress(ByVal [int] As Integer)
        If Me.prgSync.InvokeRequired Then

            Dim d As New SetSyncCallback(AddressOf SetSyncProgress)
            Me.Invoke(d, New Object() {[int]})
        Else
            Me.prgSync.Value = Me.prgSync.Maximum - [int]
        End If

    End Sub

    Private Delegate Sub AddCreateCallback(ByVal [int] As Integer)

    ''' <summary>
    ''' When SetupCreateProgress was given 62999, the bar switches to marquee style and stays at 1
    ''' with no count shown. Otherwise it behaves like AddSyncProgress: it adds [int] and shows
    ''' "value/maximum" until Value reaches Maximum - 1, then the next call unlocks the controls and
    ''' resets the bar and labels.
    ''' </summary>
    Private Sub AddCreateProgress(ByVal [int] As Integer)

        If Me.prgCreate.InvokeRequired Then

            Dim d As New AddCreateCallback(AddressOf AddCreateProgress)
            Me.Invoke(d, New Object() {[int]})
        Else
            If Me.prgCreate.Maximum = 62999 Then
                Me.prgCreate.Style = Windows.Forms.ProgressBarStyle.Marquee
                lblDatabase.Enabled = False
                lblSettings.Enabled = False
                lblSync.Enabled = False
                btnCreate.Enabled = False
                Me.prgCreate.Value = 1
                Me.lblCreateProgress.Text = ""
            Else
                Me.prgCreate.Style = Windows.Forms.ProgressBarStyle.Continuous
                If ((Me.prgCreate.Value < Me.prgCreate.Maximum - 1)) Then
                    lblDatabase.Enabled = False
                    lblSettings.Enabled = False
                    lblSync.Enabled = False
                    btnCreate.Enabled = False
                    Me.prgCreate.Value = Me.prgCreate.Value + [int]
                    Me.lblCreateProgress.Text = Me.prgCreate.Value.ToString() & "/" & Me.prgCreate.Maximum.ToString()
                Else
                    lblDatabase.Enabled = True
                    lblSettings.Enabled = True
                    lblSync.Enabled = True
                    btnCreate.Enabled = True
                    Me.lblCreateProgress.Text = ""
                    Me.lblAirport.Text = ""
                    Me.prgCreate.Value = 0
                End If
            End If



        End If

    End Sub

    ''' <summary>
    ''' The timer is stopped while its handler runs and restarted at the end, so ticks do not
    ''' overlap. Whenever the sync worker is idle, it turns a leftover marquee bar back to
    ''' continuous.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        If Not syncWorker.IsBusy Then
            prgSync.Style = Windows.Forms.ProgressBarStyle.Continuous

        End If
        Timer1.Enabled = True

    End Sub

    Private Sub lblCreate_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblCreate.LinkClicked
        boxWelcome.Visible = False
        boxDirectories.Visible = False
        boxSettings.Visible = False
        boxSync.Visible = False
        boxDBUpdate.Visible = False
        boxCreate.Visible = True
    End Sub


    Private Sub btnBrowseCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowseCreate.Click
        Dim result As DialogResult = FolderBrowserDialog1.ShowDialog()

        If (result = DialogResult.OK) Then
            txtOutputDir.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Ignores the click while a create run is already in progress.
    ''' </summary>
    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        If Not createWorker.IsBusy Then
            createWorker.RunWorkerAsync()
        End If
    End Sub


    Private Sub lblEverything_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblEverything.LinkClicked

        If Not everythingWorker.IsBusy Then

            ' prgState is given a fixed range of 0 to 100 before the worker starts, which
            ' ChangeDBProgressBar relies on to decide when the run is done.
            Me.prgState.Value = 0
            Me.prgState.Minimum = 0
            Me.prgState.Step = 1
            Me.prgState.Maximum = 100

            Me.prgSync.Style = Windows.Forms.ProgressBarStyle.Marquee

            everythingWorker.RunWorkerAsync()

        End If


    End Sub

    Private Sub lblDirectories_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblDirectories.LinkClicked
        boxWelcome.Visible = False
        boxSettings.Visible = False
        boxSync.Visible = False
        boxCreate.Visible = False
        boxDBUpdate.Visible = False
        boxDirectories.Visible = True

    End Sub

    Private Sub lblHomePage_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        Process.Start("http://www.productsite.example")
    End Sub

    Private Sub testPNG()
        Dim sourceBM As Graphics

        sourceBM = Me.CreateGraphics()

    End Sub


    ''' <summary>
    ''' Makes sure destDir exists, then renders the PDF. If creating the folder fails, a message is
    ''' shown but the conversion is still attempted. Any exception from ConvertFile, such as a
    ''' Ghostscript DLL that cannot be loaded, becomes False.
    ''' </summary>
    Private Function createPNG(ByVal filename As String, ByVal destDir As String, ByVal airportID As String) As Boolean

        Dim returnCode As Boolean = False
        Dim myGS As gsapi = New gsapi()

        Try
            If Not My.Computer.FileSystem.DirectoryExists(destDir) Then
                My.Computer.FileSystem.CreateDirectory(destDir)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "Error")
            returnCode = False
        End Try

        Try
            returnCode = myGS.ConvertFile(filename, destDir, airportID)
        Catch ex As Exception
            returnCode = False
        End Try

        Return (returnCode)

    End Function

    ''' <summary>
    ''' Appends one airport's section to an HTML file that must already exist: FileMode.Open fails
    ''' if it does not, and Seek to the end keeps the existing content. The page count of each
    ''' source PDF in pagelist sets how many images its section gets. Images are numbered across
    ''' sections in sorted key order. Sections A (2 pages) and B (1 page) give ID1.png and ID2.png
    ''' under anchor IDA, then ID3.png under IDB, matching ConvertFile's airportID%d.png names.
    ''' </summary>
    Private Function createHTML(ByVal filename As String, ByVal pdfName As String, ByVal pagelist As SortedList, ByVal airportID As String, ByVal airportName As String, ByVal tempDir As String) As Boolean

        Dim i As Integer = 1
        Dim m As Integer
        Dim ii As Integer = 6
        Dim pagefile As Integer
        Dim key As String
        Dim key2 As String
        Dim digitpage As String = "!!!!"

        Dim myPDFin As PdfSharp.Pdf.PdfDocument
        myPDFin = PdfReader.Open(pdfName, PdfDocumentOpenMode.Modify)

        'find out size of each of the original pdfs
        Dim hpdf As SortedList
        hpdf = New SortedList()
        ' Each source PDF is opened read-only just to read its PageCount, then closed.
        For Each key In pagelist.Keys
            Dim mypdf As PdfSharp.Pdf.PdfDocument
            mypdf = PdfSharp.Pdf.IO.PdfReader.Open(pagelist(key), PdfSharp.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
            hpdf.Add(key, mypdf.PageCount)
            mypdf.Close()
        Next

        Dim fsHTML As FileStream
        ' FileShare.Read still lets other readers open the file while this section is being
        ' appended.
        fsHTML = New FileStream(filename, FileMode.Open, FileAccess.Write, FileShare.Read)
        fsHTML.Seek(0, SeekOrigin.End)

        Dim swHTML As StreamWriter
        swHTML = New StreamWriter(fsHTML)
        ' The anchor named airportID is the target of the index links written by the Hashtable
        ' overload.
        swHTML.WriteLine("<p><u><a name=""" & airportID & """></a><b>" & airportID & " - " & airportName & "</b></u></p>")
        pagefile = 1
        For Each key2 In hpdf.Keys

            swHTML.WriteLine("<ul><li><a href=""#" & airportID & key2 & """>" & key2 & "</a></ul>")
            pagefile = pagefile + hpdf(key2)

        Next

        i = 0
        pagefile = 0
        For Each key2 In hpdf.Keys
            ' i keeps counting across sections, so each image name is the page's position in the
            ' whole combined document rather than within its own section.
            For m = 1 To hpdf(key2)
                i = i + 1
                swHTML.WriteLine("<p><a name=""" & airportID & key2 & """></a><img src=""" & tempDir & "\" & airportID & i & ".png""/></p>")

            Next
            pagefile = pagefile + 1
        Next

        swHTML.Close()
        fsHTML.Close()
        myPDFin.Close()
        Return (False)
    End Function

    ''' <summary>
    ''' Appends one airport's section with exactly one image per list entry, so the Nth key
    ''' (1-based) links to an image named z, then airportID, then N, then .png. Like the other
    ''' append overload, it needs the file to exist already.
    ''' </summary>
    Private Function createHTML(ByVal filename As String, ByVal airportID As String, ByVal airportName As String, ByVal mylist As SortedList, ByVal tempDir As String) As Boolean
        Dim fsHTML As FileStream
        fsHTML = New FileStream(filename, FileMode.Open, FileAccess.Write, FileShare.Read)
        fsHTML.Seek(0, SeekOrigin.End)

        Dim swHTML As StreamWriter
        swHTML = New StreamWriter(fsHTML)
        swHTML.WriteLine("<p><u><a name=""" & airportID & """></a><b>" & airportID & " - " & airportName & "</b></u></p>")
        For i = 1 To mylist.Count
            swHTML.WriteLine("<ul><li><a href=""#" & airportID & mylist.GetKey(i - 1) & """>" & mylist.GetKey(i - 1) & "</a></ul>")
        Next

        For i = 1 To mylist.Count
            swHTML.WriteLine("<p><a name=""" & airportID & mylist.GetKey(i - 1) & """></a><img src=""" & tempDir & "\" & "z" & airportID & i & ".png""/></p>")
        Next

        swHTML.Close()
        fsHTML.Close()
        Return (False)
    End Function

    ''' <summary>
    ''' Creates or overwrites the output file and writes the head, the title heading and an index.
    ''' The Hashtable is copied into a SortedList so the index is in key order. Each link targets
    ''' #key and shows the key followed by the value stored for it.
    ''' </summary>
    Private Function createHTML(ByVal destFilename As String, ByVal myhash As Hashtable, ByVal Heading As String) As Boolean


        Dim fs As FileStream = New FileStream(destFilename, FileMode.Create, FileAccess.Write)
        Dim sw As StreamWriter = New StreamWriter(fs)
        Dim mylist As SortedList

        mylist = New SortedList()
        Dim key As String
        For Each key In myhash.Keys
            mylist(key) = myhash(key)
        Next

        sw.WriteLine("<html>")
        sw.WriteLine("<head>")
        sw.WriteLine("<title>" & Heading & "</title>")
        sw.WriteLine("<meta name=""author""    content=""Doe, Alex"">")
        sw.WriteLine("<meta name=""genre""     content=""Aviation"">")
        sw.WriteLine("<meta name=""category""  content=""Reference"">")
        sw.WriteLine("<meta name=""generator"" content=""PDFRead v1.8.2b"">")
        sw.WriteLine("<style>p {text-indent:0em; margin-left:0em; margin-right:0em; margin-top:0em; margin-bottom:0em; text-align:none}</style>")
        sw.WriteLine("</head>")
        sw.WriteLine("<body>")
        sw.WriteLine("<h2 align=""center""><u>" & Heading & "</u></h2>")


        For Each key In mylist.Keys
            sw.WriteLine("<ul><li><a href=""#" & key & """>" & key & " - " & myhash(key) & "</a></ul>")
        Next

        ' This paragraph is left open so that later sections start on a new page. writeENDHTML
        ' closes it along with the body and html tags, so that function must run last.
        sw.WriteLine("<p style=""page-break-before: always"">")
        sw.Close()
        fs.Close()

        Return (False)
    End Function


    ''' <summary>
    ''' Opens the existing file and appends the closing tags at the end, after every createHTML
    ''' section has been written.
    ''' </summary>
    Private Function writeENDHTML(ByVal filename As String) As Boolean

        Dim fs As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Write)
        fs.Seek(0, SeekOrigin.End)
        Dim sw As StreamWriter = New StreamWriter(fs)
        sw.WriteLine("</p></body></html>")
        sw.Close()
        fs.Close()
    End Function
    ''' <summary>
    ''' Runs the external program named by mobiEXE on the HTML file and waits for it to exit before
    ''' reading the exit code. The UI does not respond during this wait if it is called on the UI
    ''' thread.
    ''' </summary>
    Private Function runMOBI(ByVal filename As String) As Boolean
        Dim mOptions As String = "-gif -verbose -c0 """ & filename & ""

        Dim myProcess As Process
        Dim myStringBuilder As New StringBuilder
        myProcess = New Process

        myProcess.StartInfo.FileName = mobiEXE
        myProcess.StartInfo.Arguments = mOptions

        myProcess.Start()

        myProcess.WaitForExit()
        Return (Not myProcess.ExitCode = 0)

    End Function

    ''' <summary>
    ''' Writes each non-empty output line to the console. Empty lines and the null that marks the
    ''' end of the stream are skipped.
    ''' </summary>
    Private Shared Sub MOBIProcOutputHandler(ByVal sendingProcess As System.Object, ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(outLine.Data) Then
            Console.WriteLine(outLine.Data)
        End If
    End Sub

    ''' <summary>
    ''' Same as the output handler, but each line is prefixed with ERROR so error output can be told
    ''' apart on the shared console.
    ''' </summary>
    Private Shared Sub MOBIProcErrorHandler(ByVal sendingProcess As System.Object, ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(outLine.Data) Then
            Console.WriteLine("ERROR: " & outLine.Data)
        End If
    End Sub
End Class
