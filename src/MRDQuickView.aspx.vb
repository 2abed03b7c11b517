' Serves the quick-view dashboard's charts through static page methods. Each method asks MRDBLL
' for a DataTable of counts and turns it into an XML string: a graph root holding one set element
' per bar. Methods that take paramData read its "type" key to choose both the query period and the
' axis label's date range. Every date is formatted dd/MM/yyyy with the invariant culture. When the
' table is null or has no rows, the result is an empty string, so the client receives nothing to
' draw. No state is shared between calls; each builds its own StringBuilder and MRDBLL.
Imports Cylaza.Mediware.CAS.Domain
Imports System.Globalization
Imports System.Text
Imports System.Web.UI
Imports System.Web.Script.Serialization

Partial Class MRD_MRDQuickView
    Inherits System.Web.UI.Page
    Dim _genFun As New GenFunction
    ''' <summary>
    ''' LoadTodayChartinChartout
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadTodayChartinChartout() As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ds = (New MRDBLL).LoadTodayChartinChartout
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            ' Even with a row present, the graph is emitted only if at least one count is
            ' positive; chOut = 0 and chin = 0 yields an empty string.
            If ds.Rows(0).Item("chOut") > 0 Or ds.Rows(0).Item("chin") > 0 Then
                ' Using the invariant culture keeps the '/' separators literal whatever the server
                ' culture is, so the label always reads Today(dd/MM/yyyy).
                _SbVal.Append("<graph xAxisName='Today(" + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + ")' yAxisName='Count'>")
                _SbVal.Append("<set color='008ee4' name='Chart out'  value='" & ds.Rows(0).Item("chOut") & "' toolText='' showName='0' />")
                _SbVal.Append("<set color='A66EDD' name='Chart in'  value='" & ds.Rows(0).Item("chin") & "' toolText='' showName='0' />")
                _SbVal.Append("</graph>")
            End If
        End If
        Return _SbVal.ToString
    End Function
    ''' <summary>
    ''' LoadYesterDaychartinPending
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadYesterDaychartinPending(ByVal paramData As Dictionary(Of String, String)) As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ' The Dictionary indexer throws KeyNotFoundException if the client omits "type", before
        ' any query runs.
        ds = (New MRDBLL).LoadYesterDaychartinPending(paramData("type"))
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            ' For YESTER, WEEKLY and MONTHLY, every range ends at yesterday. WEEKLY starts eight
            ' days back, and MONTHLY starts thirty-one days back.
            If paramData("type") = "YESTER" Then
                _SbVal.Append("<graph xAxisName='Yesterday(" + Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + ")' yAxisName='Count'>")
            ElseIf paramData("type") = "WEEKLY" Then
                _SbVal.Append("<graph xAxisName='" + Date.Today.AddDays(-8).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " - " + Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            ElseIf paramData("type") = "MONTHLY" Then
                _SbVal.Append("<graph xAxisName='" + Date.Today.AddDays(-31).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " - " + Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            End If
            ' This chart has a single bar, taken from the chin column of row 0.
            _SbVal.Append("<set color='008ee4' name='Missing Charts'  value='" & ds.Rows(0).Item("chin") & "' toolText='' showName='0' />")

            _SbVal.Append("</graph>")
        End If
        Return _SbVal.ToString
    End Function
    ''' <summary>
    ''' LoadVisitVsICD
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadVisitVsICD(ByVal paramData As Dictionary(Of String, String)) As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ds = (New MRDBLL).LoadVisitVsICD(paramData("type"))
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            ' Unlike the missing-chart method, these ranges end today. WEEKLY runs from seven days
            ' back to today, and MONTHLY from thirty days back to today.
            If paramData("type") = "TODAY" Then
                _SbVal.Append("<graph xAxisName='Today(" + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + ")' yAxisName='Count'>")
            ElseIf paramData("type") = "WEEKLY" Then
                _SbVal.Append("<graph xAxisName='" + Date.Today.AddDays(-7).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " - " + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            ElseIf paramData("type") = "MONTHLY" Then
                _SbVal.Append("<graph xAxisName='" + Date.Today.AddDays(-30).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " - " + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            End If
            ' ptcount and icdcount from row 0 become the Visit and ICD Marked bars.
            _SbVal.Append("<set color='008ee4' name='Visit'  value='" & ds.Rows(0).Item("ptcount") & "' toolText='' showName='0' />")
            _SbVal.Append("<set color='A66EDD' name='ICD Marked'  value='" & ds.Rows(0).Item("icdcount") & "' toolText='' showName='0' />")
            _SbVal.Append("</graph>")
        End If
        Return _SbVal.ToString
    End Function
    ''' <summary>
    ''' LoadWeeklychartinPending
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadWeeklychartinPending() As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ds = (New MRDBLL).LoadChartOutDetails()
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            _SbVal.Append("<graph xAxisName='" + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            ' Four bars are appended per row, so a table with two rows gives eight bars, repeating
            ' the names Direct, Consultation, Appointment and Admission.
            For Each row As DataRow In ds.Rows
                _SbVal.Append("<set color='EDC444' name='Direct'  value='" & row("reqcnt") & "' toolText='' showName='0' />")
                _SbVal.Append("<set color='008ee4' name='Consultation'  value='" & row("ConsultCnt") & "' toolText='' showName='0' />")
                _SbVal.Append("<set color='CD524D' name='Appointment'  value='" & row("AppCnt") & "' toolText='' showName='0' />")
                _SbVal.Append("<set color='#de4500' name='Admission'  value='" & row("AdmissionCnt") & "' toolText='' showName='0' />")
            Next
            _SbVal.Append("</graph>")
        End If
        Return _SbVal.ToString
    End Function
    ''' <summary>
    ''' LoadMothlyChartinPending
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadMothlyChartinPending() As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ds = (New MRDBLL).LoadDeptwiseChartOutDetails()
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            _SbVal.Append("<graph xAxisName='" + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            For Each row As DataRow In ds.Rows
                ' One bar per department row; dpc_desc is escaped for XML, as it may hold a quote, an
                ' ampersand or an angle bracket.
                _SbVal.Append("<set color='008ee4' name='" & System.Security.SecurityElement.Escape(row("dpc_desc")) & "'  value='" & row("cnt") & "' toolText='' showName='0' />")
            Next
            _SbVal.Append("</graph>")
        End If
        Return _SbVal.ToString
    End Function
    ''' <summary>
    ''' LoaddChartreqVSissue
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoaddChartreqVSissue() As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ds = (New MRDBLL).LoaddChartreqVSissue()
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            _SbVal.Append("<graph xAxisName='Today(" + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + ")' yAxisName='Count'>")
            _SbVal.Append("<set color='008ee4' name='Chart Requested'  value='" & ds.Rows(0).Item("Requested") & "' toolText='' showName='0' />")
            _SbVal.Append("<set color='A66EDD' name='Chart issued'  value='" & ds.Rows(0).Item("issued") & "' toolText='' showName='0' />")
            _SbVal.Append("</graph>")
        End If
        Return _SbVal.ToString
    End Function
    ''' <summary>
    ''' LoadDischargeVsICD
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function LoadDischargeVsICD(ByVal paramData As Dictionary(Of String, String)) As String
        Dim ds As New DataTable
        Dim _SbVal As New StringBuilder
        ' The period string from the client goes to LoadDischargeVsICD unchanged; only the axis
        ' label depends on matching one of the three values below.
        ds = (New MRDBLL).LoadDischargeVsICD(paramData("type"))
        If Not IsNothing(ds) AndAlso ds.Rows.Count > 0 Then
            If paramData("type") = "TODAY" Then
                _SbVal.Append("<graph xAxisName='Today(" + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + ")' yAxisName='Count'>")
            ElseIf paramData("type") = "WEEKLY" Then
                _SbVal.Append("<graph xAxisName='" + Date.Today.AddDays(-7).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " - " + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            ElseIf paramData("type") = "MONTHLY" Then
                _SbVal.Append("<graph xAxisName='" + Date.Today.AddDays(-30).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " - " + Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' yAxisName='Count'>")
            End If
            ' ptcount here is drawn as the Discharge bar, and icdcount as ICD Marked.
            _SbVal.Append("<set color='008ee4' name='Discharge'  value='" & ds.Rows(0).Item("ptcount") & "' toolText='' showName='0' />")
            _SbVal.Append("<set color='A66EDD' name='ICD Marked'  value='" & ds.Rows(0).Item("icdcount") & "' toolText='' showName='0' />")
            _SbVal.Append("</graph>")
        End If
        Return _SbVal.ToString
    End Function
End Class
