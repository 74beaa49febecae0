' Keeps a local chart database of Charts, Airports and Cities tables in step with incoming chart
' records, and starts the background work that downloads charts. Every data method builds a fresh
' OleDb command in the shared chartDBCmd field over chartDBConn and binds positional parameters.
' On failure it shows a message box and returns False instead of throwing. updateChart,
' updateAirport and updateCity choose between insert and update by first running a count query. A
' removed flag provides the pieces to mark rows, clear the mark on rows seen again and delete the
' rest with removeTagged or removeDeletedChartSQL.
Imports System.Threading
Imports System.Security.Permissions
Imports System.Data.OleDb.OleDbCommand
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Soft-deletes one chart: the row stays, but its removed flag becomes True so
    ''' removeTagged("Charts") or removeDeletedChartSQL can drop it later. A uniqID with no row
    ''' updates nothing and still returns True, because the affected-row count from ExecuteNonQuery
    ''' is not checked.
    ''' </summary>
    Private Function updateRemovedStatus(ByVal uniqID As String) As Boolean
        Dim updateChartSQL As String
        ' chartDBCmd is a form-level field that every data method replaces, so one command object
        ' is never reused across calls, and each new command starts with an empty Parameters
        ' collection.
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        updateChartSQL = "UPDATE Charts SET [removed]=@removed WHERE [uniqID]=@uniqID"
        chartDBCmd.CommandText = updateChartSQL

        ' OleDb binds parameters by position, not by name, so the Add order must follow the order
        ' of the @ placeholders in the SQL text: here removed, then uniqID.
        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("removed").Value = True
        chartDBCmd.Parameters("uniqID").Value = uniqID

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reverses updateRemovedStatus and records the revision in the same statement, so a chart that
    ''' is seen again is both kept and stamped with the current cycle.
    ''' </summary>
    Private Function updateUnRemovedStatus(ByVal uniqID As String, ByVal lastRev As String) As Boolean
        Dim updateChartSQL As String
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        updateChartSQL = "UPDATE Charts SET [removed]=@removed, [lastRev]=@lastRev WHERE [uniqID]=@uniqID"
        chartDBCmd.CommandText = updateChartSQL


        ' The parameters are added in the SQL's placeholder order: removed, lastRev, uniqID.
        ' Reordering these Add calls would bind values to the wrong columns even though the names
        ' still match.
        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters.Add("lastRev", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("removed").Value = False
        chartDBCmd.Parameters("lastRev").Value = lastRev
        chartDBCmd.Parameters("uniqID").Value = uniqID

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Inserts one new Charts row. Callers in this class check doesChartExist first. If an existing
    ''' uniqID is inserted, the database decides whether to reject it, and a rejection shows up as a
    ''' message box and False.
    ''' </summary>
    Private Function addChartSQL(ByVal procUID As String, ByVal alNum As String, ByVal chartCode As String, ByVal chartName As String, ByVal pdfName As String, ByVal lastRev As String, ByVal synced As Boolean, ByVal removed As Boolean, ByVal uniqID As String, ByVal CustomFileName As String) As Boolean
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        ' Eleven columns and eleven placeholders appear in one order, and the Add calls below
        ' repeat that order because binding is positional.
        Dim AddChartCmd As String = "INSERT INTO Charts ([uniqID], [procUID], [AlNum], [chartCode], [chartName], [pdfName], [lastDownload], [lastRev], [synced], [removed], [CustomFileName]) VALUES (@uniqID, @procUID, @alNum, @chartCode, @chartName, @pdfName, @lastDownload, @lastRev, @synced, @removed, @CustomFileName)"
        chartDBCmd.CommandText = AddChartCmd

        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("procUID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("alNum", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("chartCode", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("chartName", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("pdfName", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("lastDownload", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("lastRev", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("synced", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters.Add("CustomFileName", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("uniqID").Value = uniqID
        chartDBCmd.Parameters("procUID").Value = procUID
        chartDBCmd.Parameters("alNum").Value = alNum
        chartDBCmd.Parameters("chartCode").Value = chartCode
        chartDBCmd.Parameters("chartName").Value = chartName
        chartDBCmd.Parameters("pdfName").Value = pdfName
        ' Every new chart starts with lastDownload stored as the text "0" rather than a caller's
        ' value. This is the same text updateChart passes to updateDownloadedChart when a revision
        ' changes.
        chartDBCmd.Parameters("lastDownload").Value = "0"
        chartDBCmd.Parameters("lastRev").Value = lastRev
        chartDBCmd.Parameters("synced").Value = synced
        chartDBCmd.Parameters("removed").Value = removed
        chartDBCmd.Parameters("CustomFileName").Value = CustomFileName

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Adds up downloadNeededVolumeCount for each of the nine volume codes whose sync setting is
    ''' on. For example, AK and SW enabled with 3 and 5 pending gives 8, and with every setting off
    ''' the result is 0. The codes and settings are the same ones sync uses to start download
    ''' workers.
    ''' </summary>
    Private Function totalDownloadNeeded() As Integer
        Dim downloadsNeeded As Integer = 0
        If My.Settings.AKSync Then
            downloadsNeeded += downloadNeededVolumeCount("AK")
        End If
        If My.Settings.ECSync Then
            downloadsNeeded += downloadNeededVolumeCount("EC")
        End If
        If My.Settings.NCSync Then
            downloadsNeeded += downloadNeededVolumeCount("NC")
        End If
        If My.Settings.NESync Then
            downloadsNeeded += downloadNeededVolumeCount("NE")
        End If
        If My.Settings.NWSync Then
            downloadsNeeded += downloadNeededVolumeCount("NW")
        End If
        If My.Settings.PCSync Then
            downloadsNeeded += downloadNeededVolumeCount("PC")
        End If
        If My.Settings.SCSync Then
            downloadsNeeded += downloadNeededVolumeCount("SC")
        End If
        If My.Settings.SESync Then
            downloadsNeeded += downloadNeededVolumeCount("SE")
        End If
        If My.Settings.SWSync Then
            downloadsNeeded += downloadNeededVolumeCount("SW")
        End If
        Return downloadsNeeded
    End Function

    ''' <summary>
    ''' Runs deleteNeeded before any download starts, then launches one download worker per enabled
    ''' volume in the fixed order AK through SW.
    ''' </summary>
    Private Sub sync()
        deleteNeeded()
        If My.Settings.AKSync Then
            runDownloadWorker("AK")
        End If
        If My.Settings.ECSync Then
            runDownloadWorker("EC")
        End If
        If My.Settings.NCSync Then
            runDownloadWorker("NC")
        End If
        If My.Settings.NESync Then
            runDownloadWorker("NE")
        End If
        If My.Settings.NWSync Then
            runDownloadWorker("NW")
        End If
        If My.Settings.PCSync Then
            runDownloadWorker("PC")
        End If
        If My.Settings.SCSync Then
            runDownloadWorker("SC")
        End If
        If My.Settings.SESync Then
            runDownloadWorker("SE")
        End If
        If My.Settings.SWSync Then
            runDownloadWorker("SW")
        End If
        ' runDownloadWorker only starts each worker, so this report is raised right after all of
        ' them are launched, not after they finish. It works only because Form1_Load sets
        ' syncWorker.WorkerReportsProgress to True.
        syncWorker.ReportProgress(0)
    End Sub

    ''' <summary>
    ''' Each call creates a separate BackgroundWorker, so the workers for several volumes run at the
    ''' same time. The volume code reaches OnDownloadWork as the DoWork argument.
    ''' </summary>
    Private Sub runDownloadWorker(ByVal volume As String)

        Dim downloadWorker As New System.ComponentModel.BackgroundWorker
        downloadWorker.WorkerReportsProgress = True 'Determines if the background worker can report progress
        AddHandler downloadWorker.DoWork, AddressOf OnDownloadWork 'When the worker starts working on something
        AddHandler downloadWorker.ProgressChanged, AddressOf OndownloadProgressChanged 'When the worker reports progress
        ' RunWorkerAsync returns at once, and nothing keeps a reference to this worker after the
        ' method ends.
        downloadWorker.RunWorkerAsync(volume)

    End Sub

    ''' <summary>
    ''' Applies one incoming chart record to Charts according to userAction. "A", "C" and any other
    ''' code insert or revive the chart, while "D" soft-deletes it. The three letter codes also mark
    ''' the chart's airport unsynced and pass its airportID to deleteAirport. The Boolean results of
    ''' the SQL helpers are ignored here.
    ''' </summary>
    Private Sub updateChart(ByVal procUID As String, ByVal pdfName As String, ByVal chartName As String, ByVal chartCode As String, ByVal alNum As String, ByVal userAction As String, ByVal airportID As String, ByVal cycleID As String, ByVal uniqID As String, ByVal outputfile As String)
        Dim chartLastDownload As String = "0"
        Dim chartLastRev As String = cycleID
        Dim chartSynced As Boolean = False
        Dim chartRemoved As Boolean = False

        ' total counts every processed record, and the "D" branch takes its increment back. For
        ' example, records A, C and D leave total 2 higher.
        total += 1

        If userAction = "A" Then
            updateSyncedAirport(airportID, False)
            deleteAirport(airportID)
            ' An existing row is never inserted twice; it only gets its removed flag cleared and
            ' lastRev set to cycleID.
            If doesChartExist(uniqID) = False Then
                addChartSQL(procUID, alNum, chartCode, chartName, pdfName, chartLastRev, chartSynced, chartRemoved, uniqID, outputfile)
            Else
                updateUnRemovedStatus(uniqID, chartLastRev)
            End If
        ElseIf userAction = "D" Then
            total -= 1
            updateSyncedAirport(airportID, False)
            deleteAirport(airportID)
            ' A deletion for a chart that is not in the table changes nothing in Charts.
            If doesChartExist(uniqID) Then
                updateRemovedStatus(uniqID)
            End If
        ElseIf userAction = "C" Then
            updateSyncedAirport(airportID, False)
            deleteAirport(airportID)
            If doesChartExist(uniqID) Then
                ' The revision is compared as a string. A differing revision goes through
                ' updateChartSQL with synced False, clears the withdrawn flag and is downloaded
                ' again. An equal one only clears the withdrawn flag.
                If isChartCurrent(uniqID, chartLastRev) = False Then
                    ' The order matters: updateChartSQL writes the new revision with synced False,
                    ' updateUnRemovedStatus writes the same lastRev and clears removed, and then
                    ' updateDownloadedChart receives outputfile with "0".
                    updateChartSQL(alNum, chartLastRev, False, uniqID, outputfile)
                    updateUnRemovedStatus(uniqID, chartLastRev)
                    updateDownloadedChart(outputfile, "0")
                Else
                    updateUnRemovedStatus(uniqID, chartLastRev)
                End If
            Else
                ' A changed record for an unknown chart is inserted as new, so "C" still works
                ' when no earlier "A" was seen for it.
                addChartSQL(procUID, alNum, chartCode, chartName, pdfName, chartLastRev, chartSynced, chartRemoved, uniqID, outputfile)
            End If
        Else
            ' Codes other than "A", "C" and "D" do the same insert-or-revive as "A", but leave the
            ' airport's sync state alone and skip deleteAirport.
            If doesChartExist(uniqID) = False Then
                addChartSQL(procUID, alNum, chartCode, chartName, pdfName, chartLastRev, chartSynced, chartRemoved, uniqID, outputfile)
            Else
                updateUnRemovedStatus(uniqID, chartLastRev)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes by pdfName, but only rows already flagged removed. When a live chart and a withdrawn
    ''' one share a PDF name, the live row is kept.
    ''' </summary>
    Private Function removeDeletedChartSQL(ByVal pdfName As String) As Boolean
        Dim deletedChartSQL As String = "DELETE FROM Charts WHERE [pdfName]=@pdfName AND [removed]=@removed"
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = deletedChartSQL

        chartDBCmd.Parameters.Add("pdfName", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)

        chartDBCmd.Parameters("pdfName").Value = pdfName
        chartDBCmd.Parameters("removed").Value = True

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Hard-deletes a chart by uniqID whatever its removed flag is, unlike removeDeletedChartSQL
    ''' and removeTagged.
    ''' </summary>
    Private Function removeChart(ByVal uniqID As String) As Boolean
        Dim deletedChartSQL As String
        deletedChartSQL = "DELETE FROM Charts WHERE [uniqID]=@uniqID"
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = deletedChartSQL

        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("uniqID").Value = uniqID

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Flags every row of the named table as removed, since there is no WHERE clause. A table name
    ''' cannot be a parameter, so it is bracketed with each ] doubled; for example, a]b becomes
    ''' [a]]b] and stays one identifier.
    ''' </summary>
    Private Function markAllDeleted(ByVal deletedTable As String) As Boolean
        Dim markAllDeletedSQL As String
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        markAllDeletedSQL = "UPDATE [" & Replace(deletedTable, "]", "]]") & "] SET [removed]=@removed"
        chartDBCmd.CommandText = markAllDeletedSQL

        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)

        chartDBCmd.Parameters("removed").Value = True

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads the stored lastRev and compares it to currentRev as text, so "10" and "010" differ,
    ''' and a missing row reads as an empty string. There is no Try, so a database error propagates
    ''' to the caller; in updateChart that means it leaves the "C" branch.
    ''' </summary>
    Private Function isChartCurrent(ByVal uniqID As String, ByVal currentRev As String) As Boolean
        Dim isChartCurrentSQL As String = "SELECT [lastRev] FROM Charts WHERE [uniqID]=@uniqID"
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = isChartCurrentSQL

        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters("uniqID").Value = uniqID

        If Convert.ToString(chartDBCmd.ExecuteScalar()) = currentRev Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Follows the chart's alNum to its Airports row, then that airport's CityName and State to the
    ''' Cities row, and tests the city's Volume. A chart without a matching airport or city yields
    ''' no row. Database errors are not caught here.
    ''' </summary>
    Private Function isChartInVolume(ByVal uniqID As String, ByVal volume As String) As Boolean
        Dim isChartInVolumeSQL As String = "SELECT [Volume], [AirportICAO] from Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [uniqID]=@uniqID"
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = isChartInVolumeSQL

        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters("uniqID").Value = uniqID

        ' ExecuteScalar yields the first column, Volume. Only its first two characters are
        ' compared, e.g. "SW" matches a stored Volume that begins "SW"; a missing row or a shorter
        ' Volume gives fewer and does not match.
        If Microsoft.VisualBasic.Left(Convert.ToString(chartDBCmd.ExecuteScalar()), 2) = volume Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts the rows with this uniqID. A query failure shows a message and leaves the count at 0,
    ''' so the chart is reported absent and updateChart would try to insert it.
    ''' </summary>
    Private Function doesChartExist(ByVal uniqID As String) As Boolean
        Dim chartExistsCmd As String = "SELECT COUNT(*) FROM Charts WHERE [uniqID]=@uniqID"
        Dim chartExists As Integer = 0
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = chartExistsCmd

        chartDBCmd.Parameters.Add("uniqID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters("uniqID").Value = uniqID

        Try
            chartExists = Convert.ToInt32(chartDBCmd.ExecuteScalar())
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try

        If chartExists = 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Insert-or-update keyed on AlNum. The update path also sets removed to False, so an airport
    ''' that is seen again loses any mark set by markAllDeleted.
    ''' </summary>
    Private Sub updateAirport(ByVal alNum As String, ByVal airportID As String, ByVal airportName As String, ByVal airportICAO As String, ByVal cityID As String, ByVal stateID As String)
        If doesAirportExist(alNum) = False Then
            addAirportSQL(alNum, airportID, airportName, airportICAO, cityID, stateID)
        Else
            updateAirportSQL(alNum, airportID, airportName, airportICAO, cityID, stateID, False)
        End If
    End Sub

    ''' <summary>
    ''' Writes six columns but not removed, so a new airport row gets whatever the table supplies
    ''' for that column.
    ''' </summary>
    Private Function addAirportSQL(ByVal alNum As String, ByVal airportID As String, ByVal airportName As String, ByVal airportICAO As String, ByVal cityID As String, ByVal stateID As String) As Boolean
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        Dim addAirportCmd As String = "INSERT INTO Airports ([AirportID], [AirportName], [AirportICAO], [CityName], [State], [AlNum]) VALUES (@airportID, @airportName, @airportICAO, @cityID, @stateID, @alNum)"
        chartDBCmd.CommandText = addAirportCmd

        chartDBCmd.Parameters.Add("airportID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("airportName", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("airportICAO", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("cityID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("stateID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("alNum", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("airportID").Value = airportID
        chartDBCmd.Parameters("airportName").Value = airportName
        chartDBCmd.Parameters("airportICAO").Value = airportICAO
        chartDBCmd.Parameters("cityID").Value = cityID
        chartDBCmd.Parameters("stateID").Value = stateID
        chartDBCmd.Parameters("alNum").Value = alNum

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Removes the rows flagged removed from the named table, bracketing and escaping the name as
    ''' markAllDeleted does. It is declared As Object, so it returns a boxed Boolean True or False.
    ''' </summary>
    Private Function removeTagged(ByVal table As String) As Object
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        Dim removeTaggedCmd As String = "DELETE FROM [" & Replace(table, "]", "]]") & "] WHERE [removed]=@removed"
        chartDBCmd.CommandText = removeTaggedCmd

        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters("removed").Value = True

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Overwrites every airport column for the given AlNum, including removed, which comes from the
    ''' caller; updateAirport passes False.
    ''' </summary>
    Private Function updateAirportSQL(ByVal alNum As String, ByVal airportID As String, ByVal airportName As String, ByVal airportICAO As String, ByVal cityID As String, ByVal stateID As String, ByVal removed As Boolean) As Boolean
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        Dim airportUpdateCmd As String = "Update Airports SET [AirportID]=@airportID, [AirportName]=@airportName, [AirportICAO]=@airportICAO, [CityName]=@cityID, [State]=@stateID, [removed]=@removed WHERE [AlNum]=@alNum"
        chartDBCmd.CommandText = airportUpdateCmd

        ' The Add order airportID, airportName, airportICAO, cityID, stateID, removed, alNum
        ' mirrors the SET list followed by the WHERE clause, which positional binding requires.
        chartDBCmd.Parameters.Add("airportID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("airportName", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("airportICAO", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("cityID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("stateID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters.Add("alNum", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("airportID").Value = airportID
        chartDBCmd.Parameters("airportName").Value = airportName
        chartDBCmd.Parameters("airportICAO").Value = airportICAO
        chartDBCmd.Parameters("cityID").Value = cityID
        chartDBCmd.Parameters("stateID").Value = stateID
        chartDBCmd.Parameters("removed").Value = removed
        chartDBCmd.Parameters("alNum").Value = alNum

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Cities are keyed by the name and state pair, so two cities with the same name in different
    ''' states are separate rows. The update path sets Volume and clears removed.
    ''' </summary>
    Private Sub updateCity(ByVal cityID As String, ByVal cityVolume As String, ByVal stateID As String)
        If doesCityExist(cityID, stateID) = False Then
            addCitySQL(cityID, cityVolume, stateID)
        Else
            updateCitySQL(cityID, cityVolume, stateID, False)
        End If
    End Sub

    ''' <summary>
    ''' Works like doesChartExist but is keyed on AlNum. A failure shows a plain message box and
    ''' reports the airport absent, which sends updateAirport down the insert path.
    ''' </summary>
    Private Function doesAirportExist(ByVal alNum As String) As Boolean
        Dim airportExistsCmd As String = "SELECT COUNT(*) FROM Airports WHERE [AlNum]=@alNum"
        Dim airportExists As Integer = 0
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = airportExistsCmd

        chartDBCmd.Parameters.Add("alNum", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters("alNum").Value = alNum

        Try
            airportExists = Convert.ToInt32(chartDBCmd.ExecuteScalar())
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        If airportExists = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Matches both CityName and State. A failed query leaves the count at 0 and yields False.
    ''' </summary>
    Private Function doesCityExist(ByVal cityID As String, ByVal stateID As String) As Boolean
        Dim cityExistsCmd As String = "SELECT COUNT(*) FROM Cities WHERE [CityName]=@cityID AND [State]=@stateID"
        Dim cityExists As Integer = 0
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        chartDBCmd.CommandText = cityExistsCmd

        chartDBCmd.Parameters.Add("cityID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("stateID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters("cityID").Value = cityID
        chartDBCmd.Parameters("stateID").Value = stateID

        Try
            cityExists = Convert.ToInt32(chartDBCmd.ExecuteScalar())
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        If cityExists = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The placeholders appear as cityVolume, removed, cityID, stateID, and the Add calls follow
    ''' that order. The values below are assigned by name in a different order, which works because
    ''' only the Add order decides binding.
    ''' </summary>
    Private Function updateCitySQL(ByVal cityID As String, ByVal cityVolume As String, ByVal stateID As String, ByVal removed As Boolean) As Boolean
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        Dim cityUpdateCmd As String = "Update Cities SET [Volume]=@cityVolume, [removed]=@removed WHERE ([CityName]=@cityID AND [State]=@stateID)"
        chartDBCmd.CommandText = cityUpdateCmd

        chartDBCmd.Parameters.Add("cityVolume", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("removed", OleDb.OleDbType.Boolean)
        chartDBCmd.Parameters.Add("cityID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("stateID", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("cityID").Value = cityID
        chartDBCmd.Parameters("stateID").Value = stateID
        chartDBCmd.Parameters("cityVolume").Value = cityVolume
        chartDBCmd.Parameters("removed").Value = removed

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    Private Function addCitySQL(ByVal cityID As String, ByVal cityVolume As String, ByVal stateID As String) As Boolean
        chartDBCmd = New OleDb.OleDbCommand
        chartDBCmd.Connection = chartDBConn

        ' Inserts only name, state and volume; removed is not written here.
        Dim addCityCmd As String = "INSERT INTO Cities ([CityName], [State], [Volume]) VALUES (@cityID, @stateID, @cityVolume)"
        chartDBCmd.CommandText = addCityCmd

        chartDBCmd.Parameters.Add("cityID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("stateID", OleDb.OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("cityVolume", OleDb.OleDbType.VarChar, 255)

        chartDBCmd.Parameters("cityID").Value = cityID
        chartDBCmd.Parameters("stateID").Value = stateID
        chartDBCmd.Parameters("cityVolume").Value = cityVolume

        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' When the application is network deployed, the deployment's current version is appended to
    ''' the window title in parentheses.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If My.Application.IsNetworkDeployed Then
            Me.Text = Me.Text & " (" & System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.ToString() & ")"
        End If

        ' Everything below depends on getCurrentVersion returning True. Otherwise the form shows a
        ' fatal message and closes without creating semaphores, a connection or workers.
        If getCurrentVersion() Then
            ' _poolSync and _poolDownload start with one free slot out of one, so only one holder
            ' at a time. The two queue semaphores start full at maxDownloads and maxPRCThreads;
            ' for example, maxDownloads 4 admits four holders before a fifth waits.
            _poolSync = New Semaphore(1, 1)
            _poolDownloadQueue = New Semaphore(maxDownloads, maxDownloads)
            _poolDownload = New Semaphore(1, 1)
            _poolPRCQueue = New Semaphore(maxPRCThreads, maxPRCThreads)

            ' initConn runs before any worker is created, so every DoWork handler that follows can
            ' use chartDBConn.
            initConn()

            ' The workers are only created and wired up here. None is started, so DoWork runs only
            ' when other code calls RunWorkerAsync.
            dbWorker = New System.ComponentModel.BackgroundWorker
            dbWorker.WorkerReportsProgress = True
            AddHandler dbWorker.DoWork, AddressOf OnDBWork
            AddHandler dbWorker.ProgressChanged, AddressOf OnDBProgressChanged

            syncWorker = New System.ComponentModel.BackgroundWorker
            syncWorker.WorkerReportsProgress = True
            AddHandler syncWorker.DoWork, AddressOf OnSyncWork
            AddHandler syncWorker.ProgressChanged, AddressOf OnSyncProgressChanged
            ' Timer1_Tick turns the Sync bar back from marquee once syncWorker is idle.
            Timer1.Enabled = True

            ' createWorker and queueDownloadWorker leave WorkerReportsProgress False, so calling
            ' ReportProgress on them would throw InvalidOperationException.
            createWorker = New System.ComponentModel.BackgroundWorker
            AddHandler createWorker.DoWork, AddressOf OnCreateWork

            queueDownloadWorker = New System.ComponentModel.BackgroundWorker
            AddHandler queueDownloadWorker.DoWork, AddressOf OnQueueDownloadWork

            everythingWorker = New System.ComponentModel.BackgroundWorker
            everythingWorker.WorkerReportsProgress = True
            AddHandler everythingWorker.DoWork, AddressOf OnEverythingWork
            AddHandler everythingWorker.ProgressChanged, AddressOf OnEverythingProgressChanged
        Else
            MsgBox("Error: Cannot get current version information", MsgBoxStyle.Critical, "Fatal Error")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs on dbWorker's thread-pool thread and hands all the work to updateDB. Any progress it
    ''' reports arrives through OnDBProgressChanged.
    ''' </summary>
    Private Sub OnDBWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        updateDB()
    End Sub

End Class
