Imports System.Configuration
Imports Npgsql
Imports NpgsqlTypes

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The MRD quick view's counts, read from PostgreSQL (src/schema.sql) through the connection
    ''' string "MRD". Each method returns one query's rows, with the column names that the page reads.
    ''' </summary>
    Public Class MRDBLL
        Public Function LoadTodayChartinChartout() As DataTable
            Return Query("SELECT count(*) FILTER (WHERE issued_on = @from) AS ""chOut"", count(*) FILTER (WHERE returned_on = @from) AS chin FROM chart_request", Date.Today, Date.Today)
        End Function

        ''' <summary>
        ''' Charts taken out in the window and not returned: YESTER, WEEKLY or MONTHLY, each ending
        ''' yesterday; Nothing for any other type.
        ''' </summary>
        Public Function LoadYesterDaychartinPending(ByVal type As String) As DataTable
            Dim days As Integer
            Select Case type
                Case "YESTER" : days = 1
                Case "WEEKLY" : days = 8
                Case "MONTHLY" : days = 31
                Case Else : Return Nothing
            End Select
            Return Query("SELECT count(*) AS chin FROM chart_request WHERE issued_on BETWEEN @from AND @to AND returned_on IS NULL", Date.Today.AddDays(-days), Date.Today.AddDays(-1))
        End Function

        Public Function LoadVisitVsICD(ByVal type As String) As DataTable
            Return CountWithICD("visit_date", type)
        End Function

        ''' <summary>
        ''' Charts taken out today, by what the request came from.
        ''' </summary>
        Public Function LoadChartOutDetails() As DataTable
            Return Query("SELECT count(*) FILTER (WHERE req_source = 'DIRECT') AS reqcnt, count(*) FILTER (WHERE req_source = 'CONSULTATION') AS ""ConsultCnt"", " &
                         "count(*) FILTER (WHERE req_source = 'APPOINTMENT') AS ""AppCnt"", count(*) FILTER (WHERE req_source = 'ADMISSION') AS ""AdmissionCnt"" " &
                         "FROM chart_request WHERE issued_on = @from", Date.Today, Date.Today)
        End Function

        Public Function LoadDeptwiseChartOutDetails() As DataTable
            Return Query("SELECT d.dpc_desc, count(*) AS cnt FROM chart_request r JOIN department d ON d.dpc_id = r.dpc_id WHERE r.issued_on = @from GROUP BY d.dpc_desc ORDER BY d.dpc_desc", Date.Today, Date.Today)
        End Function

        Public Function LoaddChartreqVSissue() As DataTable
            Return Query("SELECT count(*) FILTER (WHERE requested_on = @from) AS ""Requested"", count(*) FILTER (WHERE issued_on = @from) AS issued FROM chart_request", Date.Today, Date.Today)
        End Function

        Public Function LoadDischargeVsICD(ByVal type As String) As DataTable
            Return CountWithICD("discharge_date", type)
        End Function

        ''' <summary>
        ''' Visits whose date column falls in the window, and those of them with an ICD code: TODAY,
        ''' WEEKLY or MONTHLY, each ending today; Nothing for any other type.
        ''' </summary>
        Private Function CountWithICD(ByVal column As String, ByVal type As String) As DataTable
            Dim days As Integer
            Select Case type
                Case "TODAY" : days = 0
                Case "WEEKLY" : days = 7
                Case "MONTHLY" : days = 30
                Case Else : Return Nothing
            End Select
            Return Query("SELECT count(*) AS ptcount, count(icd_code) AS icdcount FROM visit WHERE " & column & " BETWEEN @from AND @to", Date.Today.AddDays(-days), Date.Today)
        End Function

        Private Function Query(ByVal sql As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Dim table As New DataTable
            Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("MRD").ConnectionString)
                Using adapter As New NpgsqlDataAdapter(sql, connection)
                    adapter.SelectCommand.Parameters.AddWithValue("from", NpgsqlDbType.Date, fromDate)
                    adapter.SelectCommand.Parameters.AddWithValue("to", NpgsqlDbType.Date, toDate)
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function
    End Class
End Namespace
