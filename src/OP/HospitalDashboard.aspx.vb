Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.Services

Partial Public Class OP_HospitalDashboard
    Inherits System.Web.UI.Page

#Region "Methods"
    <WebMethod()>
    Public Shared Function GetConsultationTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        ' dtResult is created before the Try so that the Catch can still return it. Whatever was
        ' added before a failure is sent back to the client.
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            Dim seldate As Date
            ' seldate is handed to ConvertToDate with the day-first pattern "dd/MM/yyyy", so the
            ' client must send the day before the month.
            objGenFunction.ConvertToDate(paramData("seldate"), seldate, "dd/MM/yyyy")
            ' Every type's buckets below are cut from this one table, so the table must carry both
            ' a numeric duration column and a type column. The hospital code, the 0 and "Y" are
            ' passed to the business layer unchanged.
            dt = fnobj.GetConsultationTAT(paramData("HoCode"), 0, seldate, "Y")
            If dt.Rows.Count > 0 Then
                ' For whole-number durations the three buckets of a type do not overlap. A row
                ' with duration 4 counts only in "1-OP", 8 only in "2-OP" and 12 only in "3-OP",
                ' while a duration of 2 or less counts nowhere. Select returns the matching rows,
                ' and their Length is stored as a String.
                dtResult.Add("1-OP", dt.Select("duration>2 and duration<6 and type='OP' ").Length)
                dtResult.Add("2-OP", dt.Select("duration>5 and duration<11  and type='OP' ").Length)
                dtResult.Add("3-OP", dt.Select("duration>10  and type='OP' ").Length)

                dtResult.Add("1-LAB", dt.Select("duration>2 and duration<6 and type='LAB' ").Length)
                dtResult.Add("2-LAB", dt.Select("duration>5 and duration<11  and type='LAB' ").Length)
                dtResult.Add("3-LAB", dt.Select("duration>10  and type='LAB' ").Length)

                dtResult.Add("1-SAMPLE", dt.Select("duration>2 and duration<6 and type='SAMPLE' ").Length)
                dtResult.Add("2-SAMPLE", dt.Select("duration>5 and duration<11  and type='SAMPLE' ").Length)
                dtResult.Add("3-SAMPLE", dt.Select("duration>10  and type='SAMPLE' ").Length)

                dtResult.Add("1-PHARMACY", dt.Select("duration>2 and duration<6 and type='PHARMACY' ").Length)
                dtResult.Add("2-PHARMACY", dt.Select("duration>5 and duration<11  and type='PHARMACY' ").Length)
                dtResult.Add("3-PHARMACY", dt.Select("duration>10  and type='PHARMACY' ").Length)

                dtResult.Add("1-DISPENSE", dt.Select("duration>2 and duration<6 and type='DISPENSE' ").Length)
                dtResult.Add("2-DISPENSE", dt.Select("duration>5 and duration<11  and type='DISPENSE' ").Length)
                dtResult.Add("3-DISPENSE", dt.Select("duration>10  and type='DISPENSE' ").Length)
            Else
                ' With no rows, all fifteen keys are still added with empty strings. The caller
                ' therefore gets the same key set as in the filled case and can tell "no data"
                ' apart from a count of zero.
                dtResult.Add("1-OP", "")
                dtResult.Add("2-OP", "")
                dtResult.Add("3-OP", "")

                dtResult.Add("1-LAB", "")
                dtResult.Add("2-LAB", "")
                dtResult.Add("3-LAB", "")

                dtResult.Add("1-SAMPLE", "")
                dtResult.Add("2-SAMPLE", "")
                dtResult.Add("3-SAMPLE", "")

                dtResult.Add("1-PHARMACY", "")
                dtResult.Add("2-PHARMACY", "")
                dtResult.Add("3-PHARMACY", "")

                dtResult.Add("1-DISPENSE", "")
                dtResult.Add("2-DISPENSE", "")
                dtResult.Add("3-DISPENSE", "")
            End If
            Return dtResult
        Catch ex As Exception
            ' Logs the method name, the message and the request URL, then returns the dictionary
            ' as it stands. A missing "HoCode" or "seldate" key fails before any Add, so the
            ' client receives an empty dictionary.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of GetLabRequestTAT for the hospital code only. No date is read from paramData,
    ''' and Nothing is sent in its place.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetLabRequestTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            dt = fnobj.GetLabRequestTAT(paramData("HoCode"), 0, Nothing, "Y")
            If dt.Rows.Count > 0 Then
                ' These thresholds are cumulative, unlike the bands in GetConsultationTAT. A row
                ' with duration 12 counts under "1", "2" and "3", and a row with duration 4 only
                ' under "1". So "1" is never less than "2", which is never less than "3".
                dtResult.Add("1", dt.Select("duration>2").Length)
                dtResult.Add("2", dt.Select("duration>5").Length)
                dtResult.Add("3", dt.Select("duration>10").Length)
            End If
            ' When the table has no rows nothing is added, so the client receives an empty
            ' dictionary rather than keys with empty values.
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetLabRequestTAT, applied to GetSampleCollectionTAT: it reads the hospital
    ''' code only, sends Nothing for the date and returns cumulative counts under "1", "2" and "3".
    ''' It returns an empty dictionary when there are no rows or when an exception is logged.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetSampleCollectionTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            dt = fnobj.GetSampleCollectionTAT(paramData("HoCode"), 0, Nothing, "Y")
            If dt.Rows.Count > 0 Then
                dtResult.Add("1", dt.Select("duration>2").Length)
                dtResult.Add("2", dt.Select("duration>5").Length)
                dtResult.Add("3", dt.Select("duration>10").Length)
            End If
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetLabRequestTAT, applied to GetPharmacyRequestTAT. It gives cumulative
    ''' counts above 2, 5 and 10, and returns nothing for an empty table.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetPharmacyRequestTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            dt = fnobj.GetPharmacyRequestTAT(paramData("HoCode"), 0, Nothing, "Y")
            If dt.Rows.Count > 0 Then
                dtResult.Add("1", dt.Select("duration>2").Length)
                dtResult.Add("2", dt.Select("duration>5").Length)
                dtResult.Add("3", dt.Select("duration>10").Length)
            End If
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetLabRequestTAT, applied to GetPharmacyDispenseTAT. A row with duration 7
    ''' adds one to "1" and one to "2" but nothing to "3".
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetPharmacyDispenseTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            dt = fnobj.GetPharmacyDispenseTAT(paramData("HoCode"), 0, Nothing, "Y")
            If dt.Rows.Count > 0 Then
                dtResult.Add("1", dt.Select("duration>2").Length)
                dtResult.Add("2", dt.Select("duration>5").Length)
                dtResult.Add("3", dt.Select("duration>10").Length)
            End If
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function

    ''' <summary>
    ''' Returns chart XML as a string rather than a dictionary. It uses the same GetConsultationTAT
    ''' call and date handling as the dashboard counts, but keeps only the top band, duration above
    ''' 10, for each of the five types.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetOPDTATGraph(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFunction As New GenFunction
        ' strResult is assigned on both the success and the failure path before it is returned.
        Dim strResult As String
        Try
            Dim strQuery As String = ""
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            Dim seldate As Date
            Dim strVal1 As String
            Dim strVal2 As String
            Dim strVal3 As String
            Dim strVal4 As String
            Dim strVal5 As String
            objGenFunction.ConvertToDate(paramData("seldate"), seldate, "dd/MM/yyyy")
            dt = fnobj.GetConsultationTAT(paramData("HoCode"), 0, seldate, "Y")
            If dt.Rows.Count > 0 Then
                ' Each value is an Integer count converted to a String. The order OP, LAB, SAMPLE,
                ' PHARMACY, DISPENSE must match the category labels below, because the chart pairs
                ' the first set with the first category, the second with the second, and so on.
                strVal1 = dt.Select("duration>10  and type='OP'").Length
                strVal2 = dt.Select("duration>10  and type='LAB'").Length
                strVal3 = dt.Select("duration>10  and type='SAMPLE'").Length
                strVal4 = dt.Select("duration>10  and type='PHARMACY'").Length
                strVal5 = dt.Select("duration>10  and type='DISPENSE'").Length
            Else
                ' With no rows every value becomes an empty string, so the chart still receives
                ' five sets, each with value=''.
                strVal1 = ""
                strVal2 = ""
                strVal3 = ""
                strVal4 = ""
                strVal5 = ""
            End If
            ' The XML is built by plain string concatenation. The only variable parts inserted are
            ' the five count strings; every label and attribute is fixed text.
            strQuery = "<chart theme='fusion'  subcaption=''    showNames='1' showValues='1'  formatNumberScale='0'  plotfillalpha='100'   >"
            strQuery = strQuery & "    <categories>"
            strQuery = strQuery & "        <category label='Appointment > Consultation' />"
            strQuery = strQuery & "        <category label='Invst. Request > Lab Billing' />"
            strQuery = strQuery & "        <category label='Lab Billing > Sample Collection' />"
            strQuery = strQuery & "        <category label='Prescription > Pharmacy Billing' />"
            strQuery = strQuery & "        <category label='Pharmacy Billing > Dispensing' />"
            strQuery = strQuery & "    </categories>"
            strQuery = strQuery & "    <dataset seriesname=''>"
            ' Each set's colour is tied to its position. Reordering the categories means moving
            ' the matching set line along with it.
            strQuery = strQuery & "        <set value='" & strVal1 & "' color='191919' />"
            strQuery = strQuery & "        <set value='" & strVal2 & "' color='d81b60' />"
            strQuery = strQuery & "        <set value='" & strVal3 & "' color='43a047'/>"
            strQuery = strQuery & "        <set value='" & strVal4 & "' color='1a73e8' />"
            strQuery = strQuery & "        <set value='" & strVal5 & "' color='cddc39' />"
            strQuery = strQuery & "    </dataset>"
            strQuery = strQuery & "</chart>"
            strResult = strQuery
        Catch ex As Exception
            ' On any error the empty string is returned straight from the Catch, while the success
            ' path returns after End Try.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = ""
            Return strResult
        End Try
        Return strResult
    End Function
    ''' <summary>
    ''' Counts discharge rows where a stage value is above 2 and its companion column is still null.
    ''' The rows come from GetDischargeStatusTAT, called with just the hospital code and the parsed
    ''' date.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetDischargeRequestTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim dt As New DataTable
            Dim fnobj As New HospitalDashboardBLL
            ' hascheck is set to "Y" here, so the branch that also tests each companion column for
            ' null is the one taken.
            Dim hascheck As String = "Y"
            Dim seldate As Date
            objGenFunction.ConvertToDate(paramData("seldate"), seldate, "dd/MM/yyyy")
            dt = fnobj.GetDischargeStatusTAT(paramData("HoCode"), seldate)
            If dt.Rows.Count > 0 Then
                If hascheck = "Y" Then
                    ' A row with MEDREQ 3 and a null MEDICINERETURNREQUEST is counted under
                    ' "MEDREQ". The same row with MEDICINERETURNREQUEST filled is not counted, and
                    ' neither is a row with MEDREQ 2. Each key tests its own pair of columns, so
                    ' one row can add to several keys.
                    dtResult.Add("MEDREQ", dt.Select("MEDREQ>2 and MEDICINERETURNREQUEST is null").Length)
                    dtResult.Add("MEDREQBILLED", dt.Select("MEDREQBILLED>2 and MedicineReturnFinalised is null").Length)
                    dtResult.Add("DISBILLED", dt.Select("DISBILLED>2 and BILLGENERATED is null").Length)
                    dtResult.Add("DISRECEIPT", dt.Select("DISRECEIPT>2 and BILLRECEIPT is null").Length)
                    dtResult.Add("DISSUMMPREPARED", dt.Select("DISSUMMPREPARED>2 and DISCHARGESUMMARYFINALISED is null").Length)
                    dtResult.Add("ROOMCLEANED", dt.Select("ROOMCLEANED>2 and ROOMREADY is null").Length)
                Else
                    dtResult.Add("MEDREQ", dt.Select("MEDREQ>2").Length)
                    dtResult.Add("MEDREQBILLED", dt.Select("MEDREQBILLED>2").Length)
                    dtResult.Add("DISBILLED", dt.Select("DISBILLED>2").Length)
                    dtResult.Add("DISRECEIPT", dt.Select("DISRECEIPT>2").Length)
                    dtResult.Add("DISSUMMPREPARED", dt.Select("DISSUMMPREPARED>2").Length)
                    dtResult.Add("ROOMCLEANED", dt.Select("ROOMCLEANED>2").Length)
                End If

            Else
                ' As in GetConsultationTAT, an empty table still yields all six keys with empty
                ' strings.
                dtResult.Add("MEDREQ", "")
                dtResult.Add("MEDREQBILLED", "")
                dtResult.Add("DISBILLED", "")
                dtResult.Add("DISRECEIPT", "")
                dtResult.Add("DISSUMMPREPARED", "")
                dtResult.Add("ROOMCLEANED", "")
            End If
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function
    ''' <summary>
    ''' Returns an HTML table listing the patients of one type, taken from the same consultation
    ''' data the dashboard counts use. Callers must send "HoCode" and "type".
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetPatientDetails(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGenFunction As New GenFunction
        Dim strResult As String
        Try
            Dim dt As New DataTable
            Dim strData As New StringBuilder
            Dim fnobj As New HospitalDashboardBLL
            Dim dtRow As DataRow
            Dim i As Integer = 0
            ' The header is written before any data is read. With no matching rows, the result is
            ' a table with headers and an empty body.
            strData.AppendLine("    <table id='tblPatDetails' class='CommonTable datatable' cellspacing='0' cellpadding='5' width='100%'>")
            strData.AppendLine("    <thead>")
            strData.AppendLine("        <tr>")
            strData.AppendLine("            <th width='2%' style='text-align:left;' >Sl#</th>")
            strData.AppendLine("            <th width='15%' style='text-align:left;' >Arrival Date</th>")
            strData.AppendLine("            <th width='15%' style='text-align:left;' >Patient ID</th>")
            strData.AppendLine("            <th width='43%' style='text-align:left;' >Patient Name</th>")
            strData.AppendLine("            <th width='15%' style='text-align:left;' >Age/Gender</th>")
            strData.AppendLine("        </tr>")
            strData.AppendLine("    </thead>")
            strData.AppendLine("    <tbody>")
            ' Unlike the other methods, this one reads no seldate. It passes 2 and Date.Today to
            ' GetConsultationTAT, so the list covers the current day whatever date the client has
            ' selected.
            dt = fnobj.GetConsultationTAT(paramData("HoCode"), 2, Date.Today, "Y")
            If dt.Rows.Count > 0 Then
                ' Single quotes in the client's type are doubled, which is how a quote is written
                ' inside a DataTable filter literal, so the value stays inside the quotes.
                ' Matching rows are sorted by entryDate in ascending order.
                For Each dtRow In dt.Select("type='" & Replace(paramData("type"), "'", "''") & "'", "entryDate")
                    ' i numbers the rows 1, 2, 3 and so on in sort order, giving the Sl# column.
                    i += 1
                    strData.AppendLine("<tr>")
                    strData.AppendLine("    <td style='text-align:left;' >" & i & "</td>")
                    ' The arrival time is formatted by GetDateString as day, month and year
                    ' followed by a 12-hour time with AM or PM.
                    strData.AppendLine("    <td style='text-align:left;' >" & objGenFunction.GetDateString(dtRow("entryDate"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                    ' Text columns go through HtmlEncode, so characters such as < or & in an ID or
                    ' name appear as text rather than being read as markup. Convert.ToString turns
                    ' a DBNull into an empty string.
                    strData.AppendLine("    <td style='text-align:left;' >" & HttpUtility.HtmlEncode(Convert.ToString(dtRow("Pt_no"))) & "</td>")
                    strData.AppendLine("    <td style='text-align:left;' >" & HttpUtility.HtmlEncode(Convert.ToString(dtRow("ptc_ptname"))) & "</td>")
                    ' Age and sex share one cell, separated by a slash and a space, and each is
                    ' encoded on its own.
                    strData.AppendLine("    <td style='text-align:left;' >" & HttpUtility.HtmlEncode(Convert.ToString(dtRow("Age"))) & "/ " & HttpUtility.HtmlEncode(Convert.ToString(dtRow("sex"))) & "</td>")
                    strData.AppendLine("</tr>")
                Next
            End If
            strData.AppendLine("</tbody>")
            strData.AppendLine("</table>")
            strResult = strData.ToString()
        Catch ex As Exception
            ' Any failure, including a missing "HoCode" or "type" key, discards the partly built
            ' table. The client then receives an empty string instead of broken markup.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            strResult = ""
        End Try
        Return strResult
    End Function
#End Region
    ''' <summary>
    ''' CheckSession runs on every load, whether it is a postback or not. The Shared web methods are
    ''' served without creating the page, so this check does not run for them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim GenFx As GenFunction = New GenFunction()
        GenFx.CheckSession()
        If Not IsPostBack Then
        End If
    End Sub

    '------------------------------------- Lab 
    <WebMethod()>
    Public Shared Function GetLabResultEntryTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Uses the same band scheme as GetConsultationTAT over four types from
        ' GetLabResultEntryTAT. For whole numbers the bands are 3 to 5, 6 to 10 and above 10,
        ' keyed like "3-RADBOOK". Both "HoCode" and "seldate" are required.
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            Dim seldate As Date
            objGenFunction.ConvertToDate(paramData("seldate"), seldate, "dd/MM/yyyy")
            dt = fnobj.GetLabResultEntryTAT(paramData("HoCode"), 0, seldate, "Y")
            If dt.Rows.Count > 0 Then
                ' A LABRESULT row with duration 6 fails "duration<6" and lands only in
                ' "2-LABRESULT". One with duration 11 fails "duration<11" and lands only in
                ' "3-LABRESULT".
                dtResult.Add("1-LABRESULT", dt.Select("duration>2 and duration<6 and type='LABRESULT' ").Length)
                dtResult.Add("2-LABRESULT", dt.Select("duration>5 and duration<11  and type='LABRESULT' ").Length)
                dtResult.Add("3-LABRESULT", dt.Select("duration>10  and type='LABRESULT' ").Length)

                dtResult.Add("1-LABVERIFY", dt.Select("duration>2 and duration<6 and type='LABVERIFY' ").Length)
                dtResult.Add("2-LABVERIFY", dt.Select("duration>5 and duration<11  and type='LABVERIFY' ").Length)
                dtResult.Add("3-LABVERIFY", dt.Select("duration>10  and type='LABVERIFY' ").Length)

                dtResult.Add("1-RADBOOK", dt.Select("duration>2 and duration<6 and type='RADBOOK' ").Length)
                dtResult.Add("2-RADBOOK", dt.Select("duration>5 and duration<11  and type='RADBOOK' ").Length)
                dtResult.Add("3-RADBOOK", dt.Select("duration>10  and type='RADBOOK' ").Length)

                dtResult.Add("1-RADACCEPT", dt.Select("duration>2 and duration<6 and type='RADACCEPT' ").Length)
                dtResult.Add("2-RADACCEPT", dt.Select("duration>5 and duration<11  and type='RADACCEPT' ").Length)
                dtResult.Add("3-RADACCEPT", dt.Select("duration>10  and type='RADACCEPT' ").Length)


            Else
                ' An empty table still yields all twelve keys with empty strings, matching the key
                ' set of the filled case.
                dtResult.Add("1-LABRESULT", "")
                dtResult.Add("2-LABRESULT", "")
                dtResult.Add("3-LABRESULT", "")

                dtResult.Add("1-LABVERIFY", "")
                dtResult.Add("2-LABVERIFY", "")
                dtResult.Add("3-LABVERIFY", "")

                dtResult.Add("1-RADBOOK", "")
                dtResult.Add("2-RADBOOK", "")
                dtResult.Add("3-RADBOOK", "")

                dtResult.Add("1-RADACCEPT", "")
                dtResult.Add("2-RADACCEPT", "")
                dtResult.Add("3-RADACCEPT", "")

            End If
            Return dtResult
        Catch ex As Exception
            ' A failure while adding entries returns only the keys added before it, so the client
            ' may receive fewer than twelve keys.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function

    ''' <summary>
    ''' Gives cumulative counts like GetLabRequestTAT, taken from GetLabResultVerificationTAT with
    ''' the hospital code only and Nothing as the date. It returns an empty dictionary for an empty
    ''' table.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetLabResultVerificationTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            dt = fnobj.GetLabResultVerificationTAT(paramData("HoCode"), 0, Nothing, "Y")
            If dt.Rows.Count > 0 Then
                dtResult.Add("1", dt.Select("duration>2").Length)
                dtResult.Add("2", dt.Select("duration>5").Length)
                dtResult.Add("3", dt.Select("duration>10").Length)
            End If
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function

    '------------Radiology TAT
    <WebMethod()>
    Public Shared Function GetRadiologyArrivalTAT(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Same cumulative scheme, applied to GetRadiologyArrivalTAT. A row with duration 11 adds
        ' one to each of "1", "2" and "3".
        Dim objGenFunction As New GenFunction
        Dim dtResult As New Dictionary(Of String, String)
        Try
            Dim fnobj As New HospitalDashboardBLL
            Dim dt As New DataTable
            dt = fnobj.GetRadiologyArrivalTAT(paramData("HoCode"), 0, Nothing, "Y")
            If dt.Rows.Count > 0 Then
                dtResult.Add("1", dt.Select("duration>2").Length)
                dtResult.Add("2", dt.Select("duration>5").Length)
                dtResult.Add("3", dt.Select("duration>10").Length)
            End If
            Return dtResult
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return dtResult
        End Try
    End Function
End Class
