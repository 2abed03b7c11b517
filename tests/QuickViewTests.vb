Imports System.Configuration
Imports System.Globalization
Imports System.Net
Imports System.Web.Script.Serialization
Imports Npgsql
Imports Xunit

''' <summary>
''' Each test empties the database "mrd", puts in its own rows and calls the page's own method.
''' Days are given as offsets from today; Nothing where the day has not come.
''' </summary>
Public Class QuickViewTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from just these two
    ''' departments. The tests take department 1 as Cardiology and 2 as Surgery, which relies on
    ''' RESTART IDENTITY resetting the id sequence.
    ''' </summary>
    Public Sub New()
        Sql("TRUNCATE chart_request, visit, department RESTART IDENTITY")
        Sql("INSERT INTO department (dpc_desc) VALUES ('Cardiology'), ('Surgery')")
    End Sub

    Private Shared Sub Sql(ByVal text As String, ParamArray values() As Object)
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("MRD").ConnectionString)
            connection.Open()
            Using command As New NpgsqlCommand(text, connection)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' CObj keeps both branches typed as Object; otherwise If would type the result as Date and
    ''' turn Nothing into Date.MinValue instead of NULL. For example, -1 gives yesterday and Nothing
    ''' leaves the column NULL.
    ''' </summary>
    Private Shared Function Day(ByVal offset As Integer?) As Object
        Return If(offset.HasValue, CObj(Date.Today.AddDays(offset.Value)), Nothing)
    End Function

    ''' <summary>
    ''' Gives the first day of a window in the dd/MM/yyyy form that the tests look for in the page's
    ''' XML.
    ''' </summary>
    Private Shared Function Label(ByVal offset As Integer) As String
        Return Date.Today.AddDays(offset).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A Nothing issued means the chart was never taken out, and a Nothing returned means it has
    ''' not come back.
    ''' </summary>
    Private Shared Sub AddChart(ByVal dept As Integer, ByVal source As String, ByVal requested As Integer, ByVal issued As Integer?, Optional ByVal returned As Integer? = Nothing)
        Sql("INSERT INTO chart_request (dpc_id, req_source, requested_on, issued_on, returned_on) VALUES (@p0, @p1, @p2, @p3, @p4)", dept, source, Day(requested), Day(issued), Day(returned))
    End Sub

    ''' <summary>
    ''' A Nothing icd stores NULL, which count(icd_code) skips.
    ''' </summary>
    Private Shared Sub AddVisit(ByVal visit As Integer, ByVal discharge As Integer?, ByVal icd As String)
        Sql("INSERT INTO visit (visit_date, discharge_date, icd_code) VALUES (@p0, @p1, @p2)", Day(visit), Day(discharge), icd)
    End Sub

    Private Shared Function Typed(ByVal type As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"type", type}}
    End Function

    ''' <summary>
    ''' Chart out counts the three rows issued today. Chart in counts the two rows returned today,
    ''' whenever they were issued. The last row matches neither.
    ''' </summary>
    <Fact>
    Public Sub TodayCountsChartsTakenOutAndReturned()
        AddChart(1, "DIRECT", -1, 0, 0)
        AddChart(1, "DIRECT", 0, 0)
        AddChart(2, "DIRECT", 0, 0)
        AddChart(2, "ADMISSION", -2, -1, 0)
        AddChart(2, "ADMISSION", -2, -1)
        Dim xml = MRD_MRDQuickView.LoadTodayChartinChartout()
        Assert.Contains("name='Chart out'  value='3'", xml)
        Assert.Contains("name='Chart in'  value='2'", xml)
    End Sub

    ''' <summary>
    ''' The window runs from -first to -1. For WEEKLY (first 8), the rows at -8 and -1 count and
    ''' give 2. The returned row, the row at -9 and today's row are left out. For YESTER, both
    ''' counted rows fall on -1.
    ''' </summary>
    <Theory>
    <InlineData("YESTER", 1)>
    <InlineData("WEEKLY", 8)>
    <InlineData("MONTHLY", 31)>
    Public Sub MissingChartsCountTheWindowUpToYesterday(ByVal type As String, ByVal first As Integer)
        AddChart(1, "DIRECT", -first, -first)
        AddChart(2, "DIRECT", -1, -1)
        AddChart(2, "DIRECT", -1, -1, 0)
        AddChart(1, "DIRECT", -first - 1, -first - 1)
        AddChart(1, "DIRECT", 0, 0)
        Dim xml = MRD_MRDQuickView.LoadYesterDaychartinPending(Typed(type))
        Assert.Contains(Label(-first), xml)
        Assert.Contains("name='Missing Charts'  value='2'", xml)
    End Sub

    ''' <summary>
    ''' With TODAY (first 0), both rows that count fall on today. Visit counts 2, ICD Marked counts
    ''' only the coded one, and the row at -first-1 falls outside.
    ''' </summary>
    <Theory>
    <InlineData("TODAY", 0)>
    <InlineData("WEEKLY", 7)>
    <InlineData("MONTHLY", 30)>
    Public Sub VisitsCountTheWindowUpToToday(ByVal type As String, ByVal first As Integer)
        AddVisit(-first, Nothing, "I10")
        AddVisit(0, Nothing, Nothing)
        AddVisit(-first - 1, Nothing, "I10")
        Dim xml = MRD_MRDQuickView.LoadVisitVsICD(Typed(type))
        Assert.Contains(Label(-first), xml)
        Assert.Contains("name='Visit'  value='2'", xml)
        Assert.Contains("name='ICD Marked'  value='1'", xml)
    End Sub

    ''' <summary>
    ''' Only discharge_date decides the window; the visit date of -40 plays no part. The row with a
    ''' NULL discharge is excluded, because BETWEEN on NULL is never true.
    ''' </summary>
    <Theory>
    <InlineData("TODAY", 0)>
    <InlineData("WEEKLY", 7)>
    <InlineData("MONTHLY", 30)>
    Public Sub DischargesCountTheWindowUpToToday(ByVal type As String, ByVal first As Integer)
        AddVisit(-40, -first, "I10")
        AddVisit(-40, 0, Nothing)
        AddVisit(-40, -first - 1, "I10")
        AddVisit(0, Nothing, "I10")
        Dim xml = MRD_MRDQuickView.LoadDischargeVsICD(Typed(type))
        Assert.Contains(Label(-first), xml)
        Assert.Contains("name='Discharge'  value='2'", xml)
        Assert.Contains("name='ICD Marked'  value='1'", xml)
    End Sub

    ''' <summary>
    ''' Only the issue date counts, not the request date. Appointment shows 0 because its one row
    ''' issued today does not exist: one was issued yesterday and one never.
    ''' </summary>
    <Fact>
    Public Sub ChartsOutTodayByWhatTheRequestCameFrom()
        AddChart(1, "DIRECT", 0, 0)
        AddChart(2, "DIRECT", -1, 0)
        AddChart(1, "CONSULTATION", 0, 0)
        AddChart(1, "ADMISSION", 0, 0)
        AddChart(1, "ADMISSION", -3, 0)
        AddChart(2, "ADMISSION", -1, 0)
        AddChart(1, "APPOINTMENT", -1, -1)
        AddChart(1, "APPOINTMENT", 0, Nothing)
        Dim xml = MRD_MRDQuickView.LoadWeeklychartinPending()
        Assert.Contains("name='Direct'  value='2'", xml)
        Assert.Contains("name='Consultation'  value='1'", xml)
        Assert.Contains("name='Appointment'  value='0'", xml)
        Assert.Contains("name='Admission'  value='3'", xml)
    End Sub

    ''' <summary>
    ''' Added after the reset, Women's Health takes id 3. Its apostrophe must come through as a
    ''' readable set name, so the XML has to parse and decode back to the plain text.
    ''' </summary>
    <Fact>
    Public Sub ChartsOutTodayByDepartment()
        AddChart(1, "DIRECT", 0, 0)
        AddChart(1, "ADMISSION", -1, 0)
        AddChart(2, "DIRECT", 0, 0)
        AddChart(2, "DIRECT", -1, -1)
        Sql("INSERT INTO department (dpc_desc) VALUES ('Women''s Health')")
        AddChart(3, "DIRECT", 0, 0)
        Dim xml = MRD_MRDQuickView.LoadMothlyChartinPending()
        Assert.Contains("name='Cardiology'  value='2'", xml)
        Assert.Contains("name='Surgery'  value='1'", xml)
        Assert.Contains("Women's Health", XElement.Parse(xml).Elements("set").Select(Function(s) s.@name))
    End Sub

    ''' <summary>
    ''' Requested and issued are counted by separate dates. For example, a row requested yesterday
    ''' but issued today adds only to issued.
    ''' </summary>
    <Fact>
    Public Sub ChartsRequestedAndIssuedToday()
        AddChart(1, "DIRECT", 0, 0)
        AddChart(1, "DIRECT", 0, Nothing)
        AddChart(2, "DIRECT", 0, Nothing)
        AddChart(2, "DIRECT", -1, 0)
        AddChart(2, "DIRECT", -1, -1)
        Dim xml = MRD_MRDQuickView.LoaddChartreqVSissue()
        Assert.Contains("name='Chart Requested'  value='3'", xml)
        Assert.Contains("name='Chart issued'  value='2'", xml)
    End Sub

    ''' <summary>
    ''' The only row was issued and returned yesterday, so nothing falls on today. Both methods then
    ''' give an empty string rather than a graph with zeros.
    ''' </summary>
    <Fact>
    Public Sub DayWithNothingTakenOutGivesNoGraph()
        AddChart(1, "DIRECT", -1, -1, -1)
        Assert.Equal("", MRD_MRDQuickView.LoadTodayChartinChartout())
        Assert.Equal("", MRD_MRDQuickView.LoadMothlyChartinPending())
    End Sub

    ''' <summary>
    ''' Needs the site running locally. A JSON POST to the page path plus the method name calls the
    ''' page method, and the reply wraps the result in "d".
    ''' </summary>
    <Fact>
    Public Sub SiteServesThePageAndItsMethods()
        Const page = "http://127.0.0.1:8080/MRD/MRDQuickView.aspx"
        AddChart(1, "DIRECT", 0, 0)
        AddChart(2, "DIRECT", -1, 0)
        Using client As New WebClient
            Dim html = client.DownloadString(page)
            Assert.Contains("['chartDischargeICD', 'LoadDischargeVsICD', 'typeDischarge']", html)
            Assert.Contains("<select id=""typeDischarge"">", html)
            Assert.Contains("PageMethods.set_path(""/MRD/MRDQuickView.aspx"")", html)
            client.Headers(HttpRequestHeader.ContentType) = "application/json; charset=utf-8"
            Dim answer = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, String))(client.UploadString(page & "/LoadMothlyChartinPending", "{}"))
            Assert.StartsWith("<graph", answer("d"))
            Assert.Contains("name='Cardiology'  value='1'", answer("d"))
            Assert.Contains("name='Surgery'  value='1'", answer("d"))
        End Using
    End Sub

    ''' <summary>
    ''' Without a "type" key, the dictionary lookup throws. A type outside a method's own list gives
    ''' "". The rows added here would count under a valid type, so "" shows that the type was
    ''' rejected, not that there was no data.
    ''' </summary>
    <Fact>
    Public Sub TypedMethodsNeedAKnownType()
        AddChart(1, "DIRECT", -1, -1)
        AddVisit(0, 0, "I10")
        Dim none As New Dictionary(Of String, String)
        Assert.Throws(Of KeyNotFoundException)(Function() MRD_MRDQuickView.LoadYesterDaychartinPending(none))
        Assert.Throws(Of KeyNotFoundException)(Function() MRD_MRDQuickView.LoadVisitVsICD(none))
        Assert.Throws(Of KeyNotFoundException)(Function() MRD_MRDQuickView.LoadDischargeVsICD(none))
        Assert.Equal("", MRD_MRDQuickView.LoadYesterDaychartinPending(Typed("TODAY")))
        Assert.Equal("", MRD_MRDQuickView.LoadVisitVsICD(Typed("YESTER")))
    End Sub
End Class
