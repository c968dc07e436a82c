Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Npgsql
Imports Xunit

' Runs against the site and database that test.sh starts, with the clock in a zone where it is evening, so that
' a step of today can be 12 hours old. Each test keeps to hospital codes of its own.
Public Class DashboardTests
    ''' <summary>
    ''' The page methods and the page are reached through this address on the local machine.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' Random codes give each test instance its own hospitals, so rows from other tests or earlier
    ''' runs never enter its counts. xUnit creates a fresh instance for each test.
    ''' </summary>
    Private ReadOnly HoCode As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Private ReadOnly OtherHoCode As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
    ''' <summary>
    ''' seldate is sent in dd/MM/yyyy form, and SelDate uses today's date.
    ''' </summary>
    Private ReadOnly SelDate As String = Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

    <Fact>
    Public Sub ConsultationTATCountsTheDaysOpenStepsInEachBand()
        ' Only this hospital's OP steps that started today and are still open should count. P6 is
        ' finished, P7 began 30 hours ago, and P8 belongs to the other hospital.
        AddStep("P1", "OP", 2.5)
        AddStep("P2", "OP", 7)
        AddStep("P3", "OP", 10.5)
        AddStep("P4", "OP", 12)
        AddStep("P5", "OP", 4)
        AddStep("P6", "OP", 12, 1)
        AddStep("P7", "OP", 30)
        AddStep("P1", "LAB", 5.5)
        AddStep("P8", "OP", 2.5, hoCode:=OtherHoCode)
        Dim result = CallMethod("GetConsultationTAT", SelDate)
        ' Bands reads the keys "1-OP", "2-OP" and "3-OP" from the returned dictionary.
        Assert.Equal("1,2,1", Bands(result, "OP"))
        Assert.Equal("1,0,0", Bands(result, "LAB"))
        Assert.Equal("0,0,0", Bands(result, "DISPENSE"))
    End Sub

    <Fact>
    Public Sub ConsultationTATIsBlankWithoutRows()
        Dim values As IEnumerable(Of Object) = CallMethod("GetConsultationTAT", SelDate).Values
        ' Fifteen empty values are expected, which equals three bands for each of the five types
        ' GetConsultationTAT queries.
        Assert.Equal(15, values.Count(Function(value) value = ""))
    End Sub

    <Fact>
    Public Sub ConsultationTATWithoutDateAnswersEmptyAndLogs()
        ' The log is reached by climbing from the test output directory into src. Counting its
        ' lines first lets the test spot a new entry even when the file already holds older ones.
        Dim logFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", ConfigurationManager.AppSettings("LogFile"))
        Dim logged = If(File.Exists(logFile), File.ReadAllLines(logFile).Length, 0)
        ' Omitting seldate should return an empty answer and log an error naming the method and
        ' the missing key.
        Dim result = CallMethod("GetConsultationTAT")
        Assert.Empty(result)
        Dim lines = File.ReadAllLines(logFile)
        Assert.True(lines.Length > logged)
        Assert.Contains("GetConsultationTAT", lines.Last())
        Assert.Contains("'seldate'", lines.Last())
    End Sub

    <Theory>
    <InlineData("GetLabRequestTAT", "LAB")>
    <InlineData("GetSampleCollectionTAT", "SAMPLE")>
    <InlineData("GetPharmacyRequestTAT", "PHARMACY")>
    <InlineData("GetPharmacyDispenseTAT", "DISPENSE")>
    <InlineData("GetLabResultVerificationTAT", "LABVERIFY")>
    <InlineData("GetRadiologyArrivalTAT", "RADACCEPT")>
    Public Sub StepTATCountsOpenStepsOfItsKindOnEveryDate(method As String, type As String)
        ' P4 is closed, P5 is of another type and P6 belongs to the other hospital. That leaves
        ' P1, P2 and P3, and P3 still counts although it started before today.
        AddStep("P1", type, 3)
        AddStep("P2", type, 6)
        AddStep("P3", type, 30)
        AddStep("P4", type, 30, 20)
        AddStep("P5", "OP", 12)
        AddStep("P6", type, 12, hoCode:=OtherHoCode)
        Dim result = CallMethod(method, SelDate)
        Assert.Equal("3,2,1", String.Join(",", result("1"), result("2"), result("3")))
    End Sub

    <Fact>
    Public Sub GraphShowsTheStepsOverTenHours()
        ' P3 at nine hours and the closed P6 must not count. P5 at 10.5 hours floors to 10, so
        ' only P4 counts for PHARMACY, which gives the expected 1.
        AddStep("P1", "OP", 12)
        AddStep("P2", "OP", 11)
        AddStep("P3", "LAB", 9)
        AddStep("P4", "PHARMACY", 12)
        AddStep("P5", "PHARMACY", 10.5)
        AddStep("P6", "SAMPLE", 12, 1)
        AddStep("P7", "DISPENSE", 11)
        Dim xml As String = CallMethod("GetOPDTATGraph", SelDate)
        Assert.Equal("2,0,0,1,1", String.Join(",", XDocument.Parse(xml).Descendants("set").Select(Function(s) s.@value)))
    End Sub

    <Fact>
    Public Sub DischargeTATCountsTheDaysOpenStepsOverTwoHours()
        ' Only open milestones of today's advices older than two hours count. P1 is open
        ' everywhere, P2 has its request done 4 hours ago and its bill done 1 hour ago, P3 is one
        ' hour old, P4 was advised 30 hours ago and P5 belongs to the other hospital.
        AddDischarge(HoCode, "P1", 5)
        AddDischarge(HoCode, "P2", 5, 4, Nothing, 1)
        AddDischarge(HoCode, "P3", 1)
        AddDischarge(HoCode, "P4", 30)
        AddDischarge(OtherHoCode, "P5", 5)
        Dim result = CallMethod("GetDischargeRequestTAT", SelDate)
        Assert.Equal("1,2,1,2,2,2", String.Join(",", result("MEDREQ"), result("MEDREQBILLED"), result("DISBILLED"),
                                                result("DISRECEIPT"), result("DISSUMMPREPARED"), result("ROOMCLEANED")))
    End Sub

    <Fact>
    Public Sub PatientDetailsListTheOpenPatientsOfTheLastDaysAtTheStep()
        AddStep("P1", "OP", 3)
        AddStep("P2", "OP", 50)
        AddStep("P3", "OP", 80)
        AddStep("P4", "OP", 5, 1)
        AddStep("P5", "LAB", 4)
        AddStep("P6", "OP", 4, hoCode:=OtherHoCode)
        ' With no seldate, P2 at 50 hours is listed but P3 at 80 is not; the older of the two
        ' comes first. P4 is closed, P5 is a lab step and P6 belongs to the other hospital.
        Dim html As String = CallMethod("GetPatientDetails", type:="OP")
        Dim patients = Regex.Matches(html, "<td style='text-align:left;' >(P\d)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal("P2,P1", String.Join(",", patients))
        ' The angle brackets in the stored name must arrive HTML-encoded, and age and sex appear
        ' together in one cell.
        Assert.Contains(">Patient &lt;P1&gt;</td>", html)
        Assert.Contains(">40/ F</td>", html)
    End Sub

    <Fact>
    Public Sub LabResultEntryTATCountsTheDaysOpenStepsInEachBand()
        ' LABVERIFY is closed, so its bands stay zero, and the OP step lies outside the four
        ' result types.
        AddStep("P1", "LABRESULT", 3.5)
        AddStep("P2", "RADBOOK", 7)
        AddStep("P3", "RADACCEPT", 12)
        AddStep("P4", "LABVERIFY", 12, 1)
        AddStep("P5", "OP", 2.5)
        Dim result = CallMethod("GetLabResultEntryTAT", SelDate)
        Assert.Equal("1,0,0", Bands(result, "LABRESULT"))
        Assert.Equal("0,0,0", Bands(result, "LABVERIFY"))
        Assert.Equal("0,1,0", Bands(result, "RADBOOK"))
        Assert.Equal("0,0,1", Bands(result, "RADACCEPT"))
    End Sub

    <Fact>
    Public Sub PageSendsVisitorToSignInThenShowsTheHospitalsDay()
        ' Redirects are not followed, so the test can see the 302 to the login page. The cookie
        ' container carries the session cookie from sign-in to the next request.
        Dim handler As New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer}
        Using client As New HttpClient(handler) With {.BaseAddress = New Uri(Site)}
            Dim page = client.GetAsync("OP/HospitalDashboard.aspx").Result
            Assert.Equal(HttpStatusCode.Found, page.StatusCode)
            Assert.StartsWith("/Login.aspx?ReturnUrl=", page.Headers.Location.OriginalString)
            Dim form As New Dictionary(Of String, String) From {{"HoCode", HoCode}}
            ' Posting HoCode to the login URL should sign in and redirect back to the ReturnUrl
            ' page.
            Dim signIn = client.PostAsync(page.Headers.Location, New FormUrlEncodedContent(form)).Result
            page = client.GetAsync(signIn.Headers.Location).Result
            Assert.Equal(HttpStatusCode.OK, page.StatusCode)
            Dim html = page.Content.ReadAsStringAsync().Result
            Assert.Contains("id=""txtServerDate"" type=""hidden"" value='" & SelDate & "'", html)
            Assert.Contains("#ltChiefComplaint-" & HoCode, html)
        End Using
    End Sub

    ''' <summary>
    ''' The JSON body has one member, paramData, named after the variable by the anonymous type. It
    ''' holds string pairs, and the page method's result comes back under "d".
    ''' </summary>
    Private Function CallMethod(method As String, Optional seldate As String = Nothing, Optional type As String = Nothing) As Object
        Dim paramData As New Dictionary(Of String, String) From {{"HoCode", HoCode}}
        If seldate IsNot Nothing Then paramData.Add("seldate", seldate)
        If type IsNot Nothing Then paramData.Add("type", type)
        Dim serializer As New JavaScriptSerializer
        Using client As New HttpClient
            Dim body As New StringContent(serializer.Serialize(New With {paramData}), Encoding.UTF8, "application/json")
            Dim response = client.PostAsync(Site & "OP/HospitalDashboard.aspx/" & method, body).Result
            Return serializer.DeserializeObject(response.Content.ReadAsStringAsync().Result)("d")
        End Using
    End Function

    Private Shared Function Bands(result As Object, stepType As String) As String
        Return String.Join(",", result("1-" & stepType), result("2-" & stepType), result("3-" & stepType))
    End Function

    ''' <summary>
    ''' Leaving doneHoursAgo as Nothing stores a null endtime, so the step stays open.
    ''' </summary>
    Private Sub AddStep(ptNo As String, type As String, startHoursAgo As Double, Optional doneHoursAgo As Object = Nothing, Optional hoCode As String = Nothing)
        hoCode = If(hoCode, Me.HoCode)
        AddPatient(hoCode, ptNo)
        Execute("INSERT INTO workflowsteps (hocode, pt_no, type, starttime, endtime) VALUES (@p0, @p1, @p2, @p3, @p4)",
                hoCode, ptNo, type, HoursAgo(startHoursAgo), HoursAgo(doneHoursAgo))
    End Sub

    Private Shared Sub AddDischarge(hoCode As String, ptNo As String, adviceHoursAgo As Double, ParamArray doneHoursAgo() As Object)
        AddPatient(hoCode, ptNo)
        ' Resize pads the milestone list to six entries with Nothing, which HoursAgo turns into
        ' DBNull, so milestones that are not given stay open.
        Array.Resize(doneHoursAgo, 6)
        Execute("INSERT INTO discharges (hocode, pt_no, advicetime, medicinereturnrequest, medicinereturnfinalised, billgenerated," &
                " billreceipt, dischargesummaryfinalised, roomready) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                {hoCode, ptNo, HoursAgo(adviceHoursAgo)}.Concat(doneHoursAgo.Select(AddressOf HoursAgo)).ToArray())
    End Sub

    Private Shared Sub AddPatient(hoCode As String, ptNo As String)
        ' ON CONFLICT DO NOTHING lets several steps share one patient. Every patient is 40 and
        ' female, which the details test expects.
        Execute("INSERT INTO patients (hocode, pt_no, ptc_ptname, age, sex) VALUES (@p0, @p1, @p2, 40, 'F') ON CONFLICT DO NOTHING",
                hoCode, ptNo, "Patient <" & ptNo & ">")
    End Sub

    Private Shared Function HoursAgo(hours As Object) As Object
        ' hours is Object, so the negation is late-bound. Times are relative to the test process's
        ' clock.
        Return If(hours Is Nothing, DBNull.Value, Date.Now.AddHours(-hours))
    End Function

    Private Shared Sub Execute(sql As String, ParamArray values() As Object)
        Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("HospitalDashboard").ConnectionString)
            con.Open()
            Using cmd As New NpgsqlCommand(sql, con)
                For i = 0 To values.Length - 1
                    ' Parameters are named p0, p1 and so on in argument order, matching the @p
                    ' placeholders in the SQL.
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
