' Keeps an OleDb chart database and a local sync folder in step with a chart index published as
' XML. processXML walks that index from state to city to airport to chart record, hands each level
' to the update helpers and reports percent progress through dbWorker. The other functions query
' Airports, Charts and Cities joined on alNum, city name and state. They turn Volume plus
' CustomFileName into paths under SyncDirectory or AirportSyncDirectory, which they then download,
' check, merge or delete. Every query reassigns the shared chartDBCmd field on chartDBConn, so
' each helper builds a fresh command before using it. A lastDownload of '0' marks a chart whose
' file is not on disk.
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Drawing.Imaging
Imports System.Drawing.Image
Imports System.Threading
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Text
Imports System.Net.Cache

Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Calls markAllDeleted on all three tables first, then removeTagged on Cities before the walk
	''' and on Airports after it. Each nesting level is re-parsed from its own OuterXml, so the
	''' descendant selects such as "//city_name" only see nodes inside the current parent. A missing
	''' element or attribute makes InnerText throw a NullReferenceException, which reaches the
	''' caller instead of returning False.
	''' </summary>
	Private Function processXML(ByVal xmlfile As String) As Boolean
		Dim countFrom As String
		Dim countTo As String
		Dim cycleCode As String
		markAllDeleted("Cities")
		markAllDeleted("Airports")
		markAllDeleted("Charts")

		removeTagged("Cities")

		Dim doc As New XPathDocument(xmlfile)
		Dim nav As XPathNavigator = doc.CreateNavigator()
		Dim stateList As XPathNodeIterator = nav.Select("digital_tpp/state_code")
		Dim cycleDoc As New XmlDocument()
		' The whole document is loaded again as an XmlDocument only to read the root's cycle and
		' date attributes; cycleCode is later passed to every updateChart call.
		cycleDoc.LoadXml(nav.OuterXml())
		cycleCode = cycleDoc("digital_tpp").Attributes("cycle").InnerText
		countFrom = cycleDoc("digital_tpp").Attributes("from_edate").InnerText
		countTo = cycleDoc("digital_tpp").Attributes("to_edate").InnerText

		dbWorker.ReportProgress(0)

		Do While stateList.MoveNext()
			' CurrentPosition is 1-based after MoveNext, so with 3 states the reports are 33
			' (1/3*100), 67 (66.67 rounded) and 100, matching the 0–100 range the button sets on
			' prgState.
			dbWorker.ReportProgress(Convert.ToInt32(stateList.CurrentPosition / stateList.Count * 100))
			Dim stateDoc As New XmlDocument()
			stateDoc.LoadXml(stateList.Current.OuterXml())
			Dim stateCode As String = stateDoc("state_code").Attributes("ID").InnerText
			Dim xmlChartStreamState As New StringReader(stateList.Current.OuterXml)
			Dim xmlChartDocState As New XPathDocument(xmlChartStreamState)
			Dim cityNav As XPathNavigator = xmlChartDocState.CreateNavigator()
			' The select runs on a document built from this one state element, so it finds only
			' that state's cities.
			Dim cityList As XPathNodeIterator = cityNav.Select("//city_name")
			Do While cityList.MoveNext()
				Dim cityDoc As New XmlDocument()
				cityDoc.LoadXml(cityList.Current.OuterXml())
				Dim cityName As String = cityDoc("city_name").Attributes("ID").InnerText
				Dim volume As String = cityDoc("city_name").Attributes("volume").InnerText

				' The city is written before any of its airports, and each airport before its
				' charts, so parent rows exist when children are added.
				updateCity(cityName, volume, stateCode)
				Dim xmlChartStream As New StringReader(cityList.Current.OuterXml)
				Dim xmlChartDoc As New XPathDocument(xmlChartStream)
				Dim airportNav As XPathNavigator = xmlChartDoc.CreateNavigator()
				Dim airportList As XPathNodeIterator = airportNav.Select("//airport_name")

				Do While airportList.MoveNext()

					Dim airportDoc As New XmlDocument()
					airportDoc.LoadXml(airportList.Current.OuterXml())
					Dim airportID As String = airportDoc("airport_name").Attributes("apt_ident").InnerText
					Dim airportName As String = airportDoc("airport_name").Attributes("ID").InnerText
					Dim icaoIdent As String = airportDoc("airport_name").Attributes("icao_ident").InnerText
					Dim alnumIdent As String = airportDoc("airport_name").Attributes("alnum").InnerText

					updateAirport(alnumIdent, airportID, airportName, icaoIdent, cityName, stateCode)
					Dim xmlChartStream1 As New StringReader(airportList.Current.OuterXml)
					Dim xmlChartDoc1 As New XPathDocument(xmlChartStream1)
					Dim chartNav As XPathNavigator = xmlChartDoc1.CreateNavigator()
					Dim chartList As XPathNodeIterator = chartNav.Select("//record")

					Do While chartList.MoveNext()
						Dim chartDoc As New XmlDocument()
						chartDoc.LoadXml(chartList.Current.OuterXml())
						Dim procuid As String = chartDoc("record")("procuid").InnerText
						Dim pdf_name As String = chartDoc("record")("pdf_name").InnerText
						Dim chart_name As String = chartDoc("record")("chart_name").InnerText
						Dim chart_code As String = chartDoc("record")("chart_code").InnerText
						Dim useraction As String = chartDoc("record")("useraction").InnerText
						Dim pageNum As String = chartDoc("record")("bvpage").InnerText
						Dim bvsection As String = chartDoc("record")("bvsection").InnerText
						' These shared fields are set per record, so afterwards they hold the
						' state and city of the last chart record, not of the last city visited if
						' that city had no records.
						lastState = stateCode
						lastCity = cityName
						' This name is the chart's key (uniqID) in Charts. For example, idents
						' A, 12 and B with pdf P.PDF give "A_12_B_P.PDF".
						Dim uniqID As String = icaoIdent + "_" + procuid + "_" + alnumIdent + "_" + pdf_name

						' The chart's file name under the volume folder (CustomFileName). Slashes
						' in the chart name and airport name become dashes so they do not add
						' folder levels to the saved name.
						Dim SaveChartName As String = stateCode + "__" + airportID + "__" + chart_name.Replace("/", "-") + "__[" + airportName.Replace("/", "-") + "].pdf"
						' The revision passed here is the document's cycle attribute, the same for
						' every chart in one run.
						updateChart(procuid, pdf_name, chart_name, chart_code, alnumIdent, useraction, airportID, cycleCode, uniqID, SaveChartName)
					Loop
				Loop
			Loop
		Loop
		' Airports are only cleaned up after the whole walk, so rows touched by updateAirport
		' during this run are in place first.
		removeTagged("Airports")
		Return True
	End Function

	''' <summary>
	''' Builds the source URL from TPPSource, the revision and the PDF name with its base name
	''' upper-cased and its extension lower-cased; for example, "abc.PDF" at revision "1" gives
	''' TPPSource + "/1/ABC.pdf". A saveToName that resolves outside SyncDirectory, such as one
	''' containing "..\", returns False without downloading.
	''' </summary>
	Private Function downloadChart(ByVal pdfName As String, ByVal saveToName As String, ByVal currentRev As String) As Boolean
		Dim UpdatedDownloadLoc As String
		UpdatedDownloadLoc = My.Settings.TPPSource + "/" + currentRev + "/" + Path.GetFileNameWithoutExtension(pdfName).ToUpper + Path.GetExtension(pdfName).ToLower
		Dim saveToPath As String = My.Settings.SyncDirectory + "\" + saveToName
		If Not isUnderFolder(My.Settings.SyncDirectory, saveToPath) Then
			Return False
		End If
		Return downloadFile(UpdatedDownloadLoc, saveToPath, False)
	End Function

	''' <summary>
	''' Appending "\" before resolving stops "C:\Sync" from matching "C:\SyncOther\a.pdf".
	''' GetFullPath also collapses "..", so "C:\Sync\..\a.pdf" becomes "C:\a.pdf" and fails. A path
	''' that GetFullPath rejects counts as outside.
	''' </summary>
	Private Function isUnderFolder(ByVal baseDir As String, ByVal fileName As String) As Boolean
		Try
			Dim baseFull As String = Path.GetFullPath(baseDir + "\")
			Dim fileFull As String = Path.GetFullPath(fileName)
			Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
		Catch ex As Exception
			Return False
		End Try
	End Function
	''' <summary>
	''' Sets lastDownload on every Charts row sharing this CustomFileName; checkCharts passes "0" to
	''' mark a file as needing a new download. OleDb binds parameters by position, not by name, so
	''' the Add calls must follow the order of the @ placeholders in the SQL.
	''' </summary>
	Private Function updateDownloadedChart(ByVal CustomFileName As String, ByVal currentRev As String) As Boolean
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		Dim sqlUpdate As String
		sqlUpdate = "UPDATE Charts SET [lastDownload]=@lastDownload WHERE [CustomFileName]=@CustomFileName"
		chartDBCmd.CommandText = sqlUpdate

		chartDBCmd.Parameters.Add("lastDownload", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Add("CustomFileName", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("lastDownload").Value = currentRev
		chartDBCmd.Parameters.Item("CustomFileName").Value = CustomFileName


		Try
			chartDBCmd.ExecuteNonQuery()
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Updates the synced flag on every row with this AirportID; failures are shown in a message
	''' box and return False. Parameter order matches the placeholders, as OleDb requires.
	''' </summary>
	Private Function updateSyncedAirport(ByVal AirportID As String, ByVal synced As Boolean) As Boolean
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		Dim sqlUpdate As String
		sqlUpdate = "UPDATE Airports SET [Airports].[synced]=@synced WHERE [AirportID]=@AirportID"
		chartDBCmd.CommandText = sqlUpdate

		chartDBCmd.Parameters.Add("synced", Data.OleDb.OleDbType.Boolean)
		chartDBCmd.Parameters.Add("AirportID", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("synced").Value = synced
		chartDBCmd.Parameters.Item("AirportID").Value = AirportID


		Try
			chartDBCmd.ExecuteNonQuery()
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Same pattern keyed by pdfName, so every chart row with that PDF name gets the flag.
	''' </summary>
	Private Function updateSyncedChart(ByVal pdfName As String, ByVal synced As Boolean) As Boolean
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		Dim sqlUpdate As String
		sqlUpdate = "UPDATE Charts SET [Charts].[synced]=@synced WHERE [pdfName]=@pdfName"
		chartDBCmd.CommandText = sqlUpdate

		chartDBCmd.Parameters.Add("synced", Data.OleDb.OleDbType.Boolean)
		chartDBCmd.Parameters.Add("pdfName", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("synced").Value = synced
		chartDBCmd.Parameters.Item("pdfName").Value = pdfName


		Try
			chartDBCmd.ExecuteNonQuery()
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
			Return False
		End Try
		Return True
	End Function


	''' <summary>
	''' Returns only downloaded charts of one airport, keyed as "[chartCode] chartName" and mapped
	''' to the full path under SyncDirectory\Volume. For example, code "IAP" and name "ILS RWY 1"
	''' give the key "[IAP] ILS RWY 1". SortedList orders by key, and the indexer overwrites on
	''' duplicates, so the last row with the same code and name wins. A NULL in any selected column
	''' makes GetString throw.
	''' </summary>
	Private Function mergeDocs(ByVal airportID As String) As SortedList
		Dim sqlUpdate As String

		sqlUpdate = "SELECT [CustomFileName], [Volume], [chartName], [chartCode] " + _
		"FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [lastDownload]<>'0' AND [Airports].[AirportID]=@airportID ORDER BY [chartCode] ASC"

		Dim outputBuffer As New SortedList

		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("airportID", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("airportID").Value = airportID

		Dim chartDBReader As OleDbDataReader = chartDBCmd.ExecuteReader
		While chartDBReader.Read
			outputBuffer("[" + chartDBReader.GetString(3) + "] " + chartDBReader.GetString(2)) = My.Settings.SyncDirectory + "\" + chartDBReader.GetString(1) + "\" + chartDBReader.GetString(0)
		End While

		chartDBReader.Close()

		Return outputBuffer
	End Function

	''' <summary>
	''' For each distinct chart flagged removed, the file under SyncDirectory\Volume is deleted only
	''' if its path stays inside SyncDirectory. removeDeletedChartSQL is called for every row either
	''' way, so the database entry goes even when the file is left. Always returns True.
	''' </summary>
	Private Function deleteNeeded() As Boolean
		Dim sqlUpdate As String

		sqlUpdate = "SELECT DISTINCT [CustomFileName], [Volume] " + _
		"FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Charts].[removed]=@removed"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("removed", Data.OleDb.OleDbType.Boolean)
		chartDBCmd.Parameters.Item("removed").Value = True

		Dim chartDBReader As OleDbDataReader = chartDBCmd.ExecuteReader
		While chartDBReader.Read
			Dim removedFileName As String = My.Settings.SyncDirectory + "\" + chartDBReader.GetString(1) + "\" + chartDBReader.GetString(0)
			If isUnderFolder(My.Settings.SyncDirectory, removedFileName) Then
				deleteFile(removedFileName)
			End If
			removeDeletedChartSQL(chartDBReader.GetString(0))
		End While

		chartDBReader.Close()
		Return True
	End Function


	''' <summary>
	''' Rebuilds the airport PDF name as "State__AirportID__[AirportName].pdf" under
	''' AirportSyncDirectory\Volume; for example, volume "V-1", state "ST", ID "ABC" and name
	''' "CITY/FIELD" give "V-1\ST__ABC__[CITY-FIELD].pdf". The join with Charts returns one row per
	''' chart, so the same file can be targeted repeatedly. deleteFile returns True when the file is
	''' already gone.
	''' </summary>
	Private Function deleteAirport(ByVal airportID As String) As Boolean
		Dim sqlUpdate As String

		sqlUpdate = "SELECT [AirportID], [AirportName], [Volume], [Airports].[State] " + _
		"FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [AirportID]=@AirportID"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("AirportID", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("AirportID").Value = airportID

		Dim chartDBReader As OleDbDataReader = chartDBCmd.ExecuteReader
		While chartDBReader.Read
			Dim airportFileName As String = My.Settings.AirportSyncDirectory + "\" + chartDBReader.GetString(2) + "\" + chartDBReader.GetString(3) + "__" + chartDBReader.GetString(0) + "__[" + chartDBReader.GetString(1).Replace("/", "-") + "].pdf"
			If isUnderFolder(My.Settings.AirportSyncDirectory, airportFileName) Then
				deleteFile(airportFileName)
			End If
		End While

		chartDBReader.Close()
		Return True
	End Function

	''' <summary>
	''' For each chart marked downloaded, a missing or zero-length file resets lastDownload to "0",
	''' so the counts and downloadNeeded treat it as pending again.
	''' </summary>
	Private Function checkCharts() As Boolean
		Dim sqlUpdate As String

		sqlUpdate = "SELECT DISTINCT [CustomFileName], [Volume] " + _
		"FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [lastDownload]<>'0'"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate

		Dim chartDBReader As OleDbDataReader = chartDBCmd.ExecuteReader
		While chartDBReader.Read
			Dim chartFileName As String = My.Settings.SyncDirectory + "\" + chartDBReader.GetString(1) + "\" + chartDBReader.GetString(0)
			If Not My.Computer.FileSystem.FileExists(chartFileName) Then
				updateDownloadedChart(chartDBReader.GetString(0), "0")
			Else
				If My.Computer.FileSystem.GetFileInfo(chartFileName).Length = 0 Then
					updateDownloadedChart(chartDBReader.GetString(0), "0")
				End If
			End If
		End While

		chartDBReader.Close()
		Return True
	End Function

	''' <summary>
	''' For each synced airport, a missing or empty airport PDF clears its synced flag. A failing
	''' query returns False before any row is checked. The path is built the same way as in
	''' deleteAirport.
	''' </summary>
	Private Function checkAirports() As Boolean
		Dim sqlUpdate As String

		sqlUpdate = "SELECT DISTINCT [AirportID], [Volume], [Airports].[State], [AirportName] " + _
		"FROM Airports, Cities WHERE [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [synced]=True"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		Dim chartDBReader As OleDbDataReader
		Try
			chartDBReader = chartDBCmd.ExecuteReader
		Catch : Return False
		End Try

		While chartDBReader.Read
			Dim airportFileName As String = My.Settings.AirportSyncDirectory + "\" + chartDBReader.GetString(1) + "\" + chartDBReader.GetString(2) + "__" + chartDBReader.GetString(0) + "__[" + chartDBReader.GetString(3).Replace("/", "-") + "].pdf"
			If Not My.Computer.FileSystem.FileExists(airportFileName) Then
				updateSyncedAirport(chartDBReader.GetString(0), False)
			Else
				If My.Computer.FileSystem.GetFileInfo(airportFileName).Length = 0 Then
					updateSyncedAirport(chartDBReader.GetString(0), False)
				End If
			End If
		End While

		chartDBReader.Close()
		Return True
	End Function

	''' <summary>
	''' Takes the smallest lastRev over all charts, so one older chart makes the whole database
	''' report that older revision. A failing query returns "0".
	''' </summary>
	Private Function currentVersion() As String
		Dim retString As String
		Dim sqlUpdate As String
		sqlUpdate = "SELECT Min([lastRev]) FROM Charts"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		Try
			retString = Convert.ToString(chartDBCmd.ExecuteScalar())
		Catch ex As Exception
			retString = "0"
		End Try

		Return retString
	End Function

	Private Function volumeCount(ByVal volume As String) As Integer
		Dim retInt As Integer
		Dim sqlUpdate As String
		retInt = 0
		sqlUpdate = "SELECT Count([CustomFileName]) FROM Airports, Charts, Cities WHERE [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Volume] LIKE @volume + '%'"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("volume", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("volume").Value = volume
		Try
			retInt = Convert.ToInt32(chartDBCmd.ExecuteScalar())
		Catch ex As Exception
			retInt = 0
		End Try

		Return retInt
	End Function

	''' <summary>
	''' Counts synced airports in the volume's lettered parts, one per AirportID group. The HAVING
	''' keeps an airport only when the smallest lastDownload text among its charts is not '0'. The
	''' GROUP BY returns one row per airport, so the rows are counted on the reader. A failing query
	''' returns 0.
	''' </summary>
	Private Function createdVolumeCount(ByVal volume As String) As Integer
		Dim retInt As Integer
		Dim sqlUpdate As String
		retInt = 0
		sqlUpdate = "SELECT (Airports.[AirportID]) FROM Airports, Charts, Cities WHERE (((Airports.AlNum)=[Charts].[alNum]) AND ((Airports.CityName)=[Cities].[CityName]) AND ((Airports.State)=[Cities].[State])) AND ([Airports.synced]=True) AND [Volume] LIKE @volume + '-_' GROUP BY Airports.[AirportID] HAVING (((Min(Charts.[LastDownload]))<>'0'))"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("volume", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("volume").Value = volume
		Dim chartDBReader As OleDbDataReader
		Try
			chartDBReader = chartDBCmd.ExecuteReader
		Catch ex As Exception
			Return 0
		End Try
		While chartDBReader.Read
			retInt += 1
		End While

		chartDBReader.Close()
		Return retInt
	End Function

	''' <summary>
	''' Same grouping as createdVolumeCount, but over all volumes and for airports not yet synced.
	''' </summary>
	Private Function createNeededCount() As Integer
		Dim retInt As Integer
		Dim sqlUpdate As String
		retInt = 0
		sqlUpdate = "SELECT (Airports.[AirportID]) FROM Airports, Charts, Cities WHERE (((Airports.AlNum)=[Charts].[alNum]) AND ((Airports.CityName)=[Cities].[CityName]) AND ((Airports.State)=[Cities].[State])) AND ([Airports.synced]=False) GROUP BY Airports.[AirportID] HAVING (((Min(Charts.[LastDownload]))<>'0'))"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		Dim chartDBReader As OleDbDataReader
		Try
			chartDBReader = chartDBCmd.ExecuteReader
		Catch ex As Exception
			Return 0
		End Try

		While chartDBReader.Read
			retInt += 1
		End While
		chartDBReader.Close()
		Return retInt
	End Function

	''' <summary>
	''' Counts downloaded charts in the volume's '-_' parts. The inner Catch swallows query errors,
	''' so a failure returns the initial 0.
	''' </summary>
	Private Function downloadedVolumeCount(ByVal volume As String) As Integer
		Dim retInt As Integer
		Dim sqlUpdate As String
		retInt = 0
		sqlUpdate = "SELECT Count([CustomFileName]) FROM Airports, Charts, Cities WHERE [lastDownload]<>'0' AND [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Volume] LIKE @volume + '-_'"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("volume", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("volume").Value = volume
		Try
			Try
				retInt = Convert.ToInt32(chartDBCmd.ExecuteScalar())
			Catch : End Try
			Return retInt
		Catch ex As Exception
			Return 0
		End Try

	End Function

	''' <summary>
	''' Mirror of downloadedVolumeCount for charts still marked '0'.
	''' </summary>
	Private Function downloadNeededVolumeCount(ByVal volume As String) As Integer
		Dim retInt As Integer
		Dim sqlUpdate As String
		retInt = 0
		sqlUpdate = "SELECT Count([CustomFileName]) FROM Airports, Charts, Cities WHERE [lastDownload]='0' AND [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Volume] LIKE @volume + '-_'"
		chartDBCmd = New OleDbCommand
		chartDBCmd.Connection = chartDBConn
		chartDBCmd.CommandText = sqlUpdate
		chartDBCmd.Parameters.Add("volume", Data.OleDb.OleDbType.VarChar, 255)
		chartDBCmd.Parameters.Item("volume").Value = volume
		Try
			Try
				retInt = Convert.ToInt32(chartDBCmd.ExecuteScalar())
			Catch : End Try
			Return retInt
		Catch ex As Exception
			Return 0
		End Try
	End Function

	''' <summary>
	''' Queues every pending chart whose volume starts with the given text; this uses '%', unlike
	''' the '-_' counts. SetVolume is called once before the rows are read. Always returns True if
	''' no exception escapes.
	''' </summary>
	Private Function downloadNeeded(ByVal volume As String) As Boolean
		Dim sqlUpdate As String
		sqlUpdate = "SELECT Charts.pdfName, Charts.CustomFileName, [Volume] FROM Airports, Charts, Cities WHERE [lastDownload]='0' AND [Airports].[AlNum]=[Charts].[alNum] AND [Airports].[CityName]=[Cities].[CityName] AND [Airports].[State]=[Cities].[State] AND [Volume] LIKE @volume + '%'"

		' _poolSync lets only one volume query run at a time. downloadList is only added to while
		' _poolDownload is held. Both are released, and the reader closed, even when the query or
		' an Add throws.
		_poolSync.WaitOne()
		Try
			chartDBCmd = New OleDbCommand
			chartDBCmd.Connection = chartDBConn
			chartDBCmd.CommandText = sqlUpdate
			chartDBCmd.Parameters.Add("volume", Data.OleDb.OleDbType.VarChar, 255)
			chartDBCmd.Parameters.Item("volume").Value = volume
			Dim chartDBReader As OleDbDataReader = chartDBCmd.ExecuteReader
			Try
				SetVolume(volume)

				While chartDBReader.Read
					_poolDownload.WaitOne()
					Try
						' The key has the Volume\CustomFileName shape that checkCharts and
						' deleteNeeded place under SyncDirectory, and the value is the PDF name on
						' the server.
						downloadList.Add(chartDBReader.GetString(2) + "\" + chartDBReader.GetString(1), chartDBReader.GetString(0))
					Finally
						_poolDownload.Release()
					End Try
				End While
			Finally
				chartDBReader.Close()
			End Try
		Finally
			_poolSync.Release()
		End Try
		Return True

	End Function


	''' <summary>
	''' Returns True when the file is absent, so repeated deletes succeed. The delete is permanent
	''' rather than to the Recycle Bin, and any failure returns False.
	''' </summary>
	Private Function deleteFile(ByVal fileName As String) As Boolean
		If My.Computer.FileSystem.FileExists(fileName) Then
			Try
				My.Computer.FileSystem.DeleteFile(fileName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
			Catch ex As Exception
				Return False
			End Try
		End If
		Return True
	End Function

	''' <summary>
	''' With showDialog set, My.Computer.Network.DownloadFile shows its progress UI, uses a 100 ms
	''' connection timeout and overwrites the target. Otherwise a WebClient is used. Both paths
	''' succeed only if a non-empty file ends up at saveto.
	''' </summary>
	Private Function downloadFile(ByVal location As String, ByVal saveto As String, ByVal showDialog As Boolean) As Boolean
		If showDialog Then
			Try
				My.Computer.Network.DownloadFile(location, saveto, Nothing, Nothing, showDialog, 100, True)
			Catch ex As Exception
				Return False
			End Try
		Else
			Try
				' Bypassing the cache makes each call fetch from the server rather than reuse a
				' stored response.
				Dim noCache As New RequestCachePolicy(RequestCacheLevel.BypassCache)

				Dim myWebClient As New WebClient()
				myWebClient.CachePolicy = noCache
				myWebClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)")
				myWebClient.Headers.Add("Referer", "http://naco.faa.gov/digital_tpp_search.asp")
				Try
					' Removing the old file first keeps a leftover copy from passing the final
					' length check when this download writes nothing.
					If My.Computer.FileSystem.FileExists(saveto) Then
						deleteFile(saveto)
					End If
				Catch ex As Exception
				End Try

				' The download runs asynchronously but is polled every 100 ms until its completed
				' event arrives, so this call blocks its thread. An error from the async download
				' (a failed request, a connection dropped partway) comes with that event, and the
				' partial or empty file it left is deleted; a file left empty also counts as
				' failed.
				' Mono's WebClient runs the steps of an async download through the caller's
				' synchronization context, which this loop blocks on the form's thread; without one
				' they run on the thread pool.
				Dim downloadResult As AsyncCompletedEventArgs = Nothing
				' The handler only stores the event arguments, and the polling loop below watches
				' that local.
				AddHandler myWebClient.DownloadFileCompleted, Sub(sender, e) downloadResult = e
				Dim callerContext As SynchronizationContext = SynchronizationContext.Current
				SynchronizationContext.SetSynchronizationContext(Nothing)
				myWebClient.DownloadFileAsync(New System.Uri(location), saveto)
				' The caller's context is restored straight after the async call starts, so only
				' the start runs without it.
				SynchronizationContext.SetSynchronizationContext(callerContext)
				' There is no timeout on this loop; it ends only when the completed event fires.
				While downloadResult Is Nothing
					System.Threading.Thread.Sleep(100)
				End While
				If downloadResult.Error IsNot Nothing Then
					deleteFile(saveto)
					Return False
				End If
			Catch ex As Exception
				Return False
			End Try
		End If

		' Shared success test for both paths: the file must exist and be longer than zero bytes.
		If My.Computer.FileSystem.FileExists(saveto) AndAlso My.Computer.FileSystem.GetFileInfo(saveto).Length > 0 Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Compares the database's lowest revision with the version that getCurrentVersion stored; this
	''' is a plain string comparison.
	''' </summary>
	Private Function isDBCurrent() As Boolean
		If currentVersion() = My.Settings.TPPSyncVersion Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Calls markAllDeleted on all three tables before any removeTagged call, then removes Cities,
	''' Airports and Charts in that order.
	''' </summary>
	Private Sub cleanDB()
		markAllDeleted("Cities")
		markAllDeleted("Airports")
		markAllDeleted("Charts")

		removeTagged("Cities")
		removeTagged("Airports")
		removeTagged("Charts")
	End Sub

	''' <summary>
	''' True when the database's lowest revision equals the previous published version.
	''' </summary>
	Private Function isDBLastVersion() As Boolean
		If currentVersion() = My.Settings.LastTPPSyncVersion Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' An out-of-date database is only cleared when it is not even at the previous version;
	''' otherwise the rebuild starts on the existing rows. The bar is reset to 0–100 to match
	''' processXML's percentages. RunWorkerAsync throws if dbWorker is still busy.
	''' </summary>
	Private Sub btnUpdateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateDatabase.Click
		If isDBCurrent() = False Then
			If Not isDBLastVersion() Then
				cleanDB()
			End If
			prgState.Value = 0
			prgState.Minimum = 0
			prgState.Step = 1
			prgState.Maximum = 100
			dbWorker.RunWorkerAsync()
		Else
			MsgBox("Database is already current", MsgBoxStyle.Information, "Update")
		End If
	End Sub


	''' <summary>
	''' Downloads the sync descriptor from updateLocation into a temp file, which is deleted on
	''' every return path. It requires TPP, AFD and LastTPP elements and returns False at the first
	''' one missing. Values already assigned to My.Settings stay changed in memory, but
	''' My.Settings.Save runs only when all three are found.
	''' </summary>
	Private Function getCurrentVersion() As Boolean
		Dim savedFile As String = My.Computer.FileSystem.GetTempFileName

		If downloadFile(updateLocation, savedFile, False) Then
			Dim doc As New XPathDocument(savedFile)
			Dim nav As XPathNavigator = doc.CreateNavigator()
			Dim topDoc As New XmlDocument()
			topDoc.LoadXml(nav.OuterXml())

			Dim tpp As XPathNodeIterator = nav.Select("NACOSync/TPP")
			If tpp.MoveNext() Then
				Dim tppDoc As New XmlDocument()
				tppDoc.LoadXml(tpp.Current.OuterXml())
				' These assignments happen before the AFD and LastTPP checks, so a later failure
				' still leaves the new TPP values in the current settings.
				My.Settings.TPPSyncLocation = tppDoc("TPP").Attributes("location").InnerText
				My.Settings.TPPSyncVersion = tppDoc("TPP").Attributes("version").InnerText
			Else
				deleteFile(savedFile)
				Return False
			End If

			Dim afd As XPathNodeIterator = nav.Select("NACOSync/AFD")
			If afd.MoveNext() Then
				Dim afdDoc As New XmlDocument()
				afdDoc.LoadXml(afd.Current.OuterXml())
				My.Settings.AFDSyncLocation = afdDoc("AFD").Attributes("location").InnerText
				My.Settings.AFDSyncVersion = afdDoc("AFD").Attributes("version").InnerText
			Else
				deleteFile(savedFile)
				Return False
			End If

			Dim lastTPP As XPathNodeIterator = nav.Select("NACOSync/LastTPP")
			If lastTPP.MoveNext() Then
				Dim lastDoc As New XmlDocument()
				lastDoc.LoadXml(lastTPP.Current.OuterXml())
				My.Settings.LastTPPSyncVersion = lastDoc("LastTPP").Attributes("version").InnerText
			Else
				deleteFile(savedFile)
				Return False
			End If
			My.Settings.Save()
			deleteFile(savedFile)
			Return True
		End If
		deleteFile(savedFile)
		Return False
	End Function

End Class
