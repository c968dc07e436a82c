Imports System.Configuration
Imports Npgsql

Public Class HospitalDashboardBLL

    ''' <summary>
    ''' Consultation spans five step types, so the returned table mixes their rows, and callers
    ''' separate them by the type column.
    ''' </summary>
    Public Function GetConsultationTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "OP", "LAB", "SAMPLE", "PHARMACY", "DISPENSE")
    End Function

    ''' <summary>
    ''' Each single-step method differs only in the one type it passes to GetStepTAT.
    ''' </summary>
    Public Function GetLabRequestTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "LAB")
    End Function

    Public Function GetSampleCollectionTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "SAMPLE")
    End Function

    Public Function GetPharmacyRequestTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "PHARMACY")
    End Function

    Public Function GetPharmacyDispenseTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "DISPENSE")
    End Function

    ''' <summary>
    ''' Result entry groups the lab result and verification steps with the two radiology steps into
    ''' one table.
    ''' </summary>
    Public Function GetLabResultEntryTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "LABRESULT", "LABVERIFY", "RADBOOK", "RADACCEPT")
    End Function

    Public Function GetLabResultVerificationTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "LABVERIFY")
    End Function

    Public Function GetRadiologyArrivalTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String) As DataTable
        Return GetStepTAT(HoCode, days, fromDate, pending, "RADACCEPT")
    End Function

    ''' <summary>
    ''' Unlike GetStepTAT, this method has no lookback and no pending filter. It reads only
    ''' discharges advised on fromDate's calendar day, from that midnight up to the next one.
    ''' </summary>
    Public Function GetDischargeStatusTAT(ByVal HoCode As String, ByVal fromDate As Date) As DataTable
        ' Each hour column runs from advicetime to its milestone, or to @now while the milestone
        ' is null, so open items keep ageing. Values are not floored: 90 minutes gives 1.5. The
        ' raw milestone columns are returned as well, so callers can tell done from open.
        Dim strQuery As String = "SELECT medicinereturnrequest, medicinereturnfinalised, billgenerated, billreceipt, dischargesummaryfinalised, roomready," &
            " extract(epoch FROM coalesce(medicinereturnrequest, @now) - advicetime) / 3600 AS medreq," &
            " extract(epoch FROM coalesce(medicinereturnfinalised, @now) - advicetime) / 3600 AS medreqbilled," &
            " extract(epoch FROM coalesce(billgenerated, @now) - advicetime) / 3600 AS disbilled," &
            " extract(epoch FROM coalesce(billreceipt, @now) - advicetime) / 3600 AS disreceipt," &
            " extract(epoch FROM coalesce(dischargesummaryfinalised, @now) - advicetime) / 3600 AS dissummprepared," &
            " extract(epoch FROM coalesce(roomready, @now) - advicetime) / 3600 AS roomcleaned" &
            " FROM discharges WHERE hocode = @hocode AND advicetime >= @fromdate AND advicetime < @todate"
        Return GetDataTable(strQuery, New NpgsqlParameter("hocode", HoCode), New NpgsqlParameter("fromdate", fromDate.Date),
                            New NpgsqlParameter("todate", fromDate.Date.AddDays(1)))
    End Function

    Private Function GetStepTAT(ByVal HoCode As String, ByVal days As Integer, ByVal fromDate As Date, ByVal pending As String, ByVal ParamArray types() As String) As DataTable
        ' Duration is whole elapsed hours, floored, and an open step is measured to @now. For
        ' example, a step still open 2.5 hours after it started gives 2. The quoted aliases keep
        ' their mixed case as DataTable column names.
        Dim strQuery As String = "SELECT s.type, floor(extract(epoch FROM coalesce(s.endtime, @now) - s.starttime) / 3600) AS duration," &
            " s.starttime AS ""entryDate"", p.pt_no AS ""Pt_no"", p.ptc_ptname, p.age AS ""Age"", p.sex" &
            " FROM workflowsteps s JOIN patients p ON p.hocode = s.hocode AND p.pt_no = s.pt_no" &
            " WHERE s.hocode = @hocode AND s.type = ANY(@types) AND (@pending <> 'Y' OR s.endtime IS NULL)" &
            " AND (@alldates OR (s.starttime >= @fromdate AND s.starttime < @todate))"
        Return GetDataTable(strQuery, New NpgsqlParameter("hocode", HoCode), New NpgsqlParameter("types", types),
                            New NpgsqlParameter("pending", If(pending, "")), New NpgsqlParameter("alldates", fromDate = Nothing),
                            New NpgsqlParameter("fromdate", fromDate.Date.AddDays(-days)), New NpgsqlParameter("todate", fromDate.Date.AddDays(1)))
    End Function

    ''' <summary>
    ''' Each call builds a new connection from the HospitalDashboard connection string, and Fill
    ''' opens and closes it. The Using blocks dispose the adapter, command and connection even if
    ''' Fill throws.
    ''' </summary>
    Private Function GetDataTable(ByVal strQuery As String, ByVal ParamArray parameters() As NpgsqlParameter) As DataTable
        Dim dt As New DataTable
        Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("HospitalDashboard").ConnectionString)
            Using cmd As New NpgsqlCommand(strQuery, con)
                cmd.Parameters.AddRange(parameters)
                ' @now is added to every command, so all rows of one call measure open items
                ' against a single application-clock instant.
                cmd.Parameters.Add(New NpgsqlParameter("now", Date.Now))
                Using da As New NpgsqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function
End Class
