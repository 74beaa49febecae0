' Keeps one chart database connection for every Form1 and writes a chart's number, revision, sync
' flag and custom file name back to its row. initConn must open the connection before
' updateChartSQL runs, and closeConn closes it; the shared constructor gives PDFsharp the machine
' font resolver before any PDF is drawn.
Imports System
Imports System.Data.OleDb
Imports System.Deployment
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Fonts

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Protected Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog

    ''' <summary>
    ''' Shared across all Form1 instances; initConn opens it and closeConn closes it.
    ''' </summary>
    Private Shared chartDBConn As New OleDbConnection()

    ''' <summary>
    ''' PDFsharp reads a font's bytes through Windows GDI unless a resolver serves them, so the
    ''' machine's fonts are handed to it once, before any PDF is drawn.
    ''' </summary>
    Shared Sub New()
        GlobalFontSettings.FontResolver = New MachineFontResolver()
    End Sub

    Private Sub initConn()
        chartDBConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;User Id=admin;Password=;Data Source=" + My.Application.Info.DirectoryPath + "\Resources\NACOChartDB.mdb;"
        chartDBConn.ConnectionString = chartDBConnStr
        ' Opening a connection that is already open throws, so calls to initConn and closeConn
        ' must alternate.
        chartDBConn.Open()
    End Sub

    Private Sub closeConn()
        chartDBConn.Close()
    End Sub

    Private Function updateChartSQL(ByVal alNum As String, ByVal lastRev As String, ByVal synced As Boolean, ByVal uniqID As String, ByVal CustomFileName As String) As Boolean

        'make db updater
        chartDBCmd = New OleDbCommand()

        chartDBCmd.Connection = chartDBConn
        Dim DBL_UpdateEntry As String = "UPDATE Charts SET [AlNum]=@alNum,[lastRev]=@lastRev ,[Charts].[synced]=@synced, [CustomFileName]=@CustomFileName WHERE [uniqID]=@uniqID"

        chartDBCmd.CommandText = DBL_UpdateEntry

        ' OleDb binds parameters by position, not by name, so these adds must follow the
        ' placeholder order in the SQL, with uniqID last for the WHERE clause.
        chartDBCmd.Parameters.Add("alNum", OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("lastRev", OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("synced", OleDbType.Boolean)
        chartDBCmd.Parameters.Add("CustomFileName", OleDbType.VarChar, 255)
        chartDBCmd.Parameters.Add("uniqID", OleDbType.VarChar, 255)

        chartDBCmd.Parameters("uniqID").Value = uniqID
        chartDBCmd.Parameters("alNum").Value = alNum
        chartDBCmd.Parameters("lastRev").Value = lastRev
        chartDBCmd.Parameters("synced").Value = synced
        chartDBCmd.Parameters("CustomFileName").Value = CustomFileName
        Try
            chartDBCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Return False
        End Try
        ' True means no exception was raised, even when no row had this uniqID and nothing
        ' changed.
        Return True
    End Function

End Class
