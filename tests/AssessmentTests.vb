Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Checks the assessment dashboard against rows written straight into the database.
''' </summary>
Public Class AssessmentTests
    Private Shared Sub AddAssessment(ByVal sAssmentNo As String, ByVal sPtNo As String, ByVal sHoCode As String, ByVal sDoCode As String,
                                     ByVal dDate As Date, ByVal sPending As String, Optional ByVal sFinal As String = "N")
        ' @p4 fills both the assessment date and the added date. The reason is always Review, and
        ' the final flag defaults to N.
        Insert("INSERT INTO PATIENTASSESSMENT (PAC_ASSMENTNO, PT_NO, MH_CODE, DO_CODE, PAD_ASMTDATE, PAD_ADDDATE, PAC_REASON, PAC_ASSESSMENTPENDING, PAC_FINALASSESSMENT)" &
               " VALUES (@p0, @p1, @p2, @p3, @p4, @p4, 'Review', @p5, @p6)", sAssmentNo, sPtNo, sHoCode, sDoCode, dDate, sPending, sFinal)
    End Sub

    <Fact>
    Public Sub DashboardListsThatHospitalsAssessmentsOfTheDate()
        Dim sCode As String = NewCode()
        ' Six characters of the fresh code make a hospital code unique to this run, so no other
        ' rows share it.
        Dim sHoCode As String = sCode.Substring(0, 6)
        Dim dDate As Date = Date.Today.AddDays(-10)
        Insert("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES (@p0, @p1, 'GEN')", sCode, "DR WHO " & sCode)
        Dim sPending1 As String = NewPatient("PENDING ONE"), sPending2 As String = NewPatient("PENDING TWO"), sDone As String = NewPatient("DONE ONE")
        Dim sOtherHospital As String = NewPatient("OTHER HOSPITAL"), sOtherDay As String = NewPatient("OTHER DAY")
        AddAssessment(sCode & "P1", sPending1, sHoCode, sCode, dDate, "Y")
        AddAssessment(sCode & "P2", sPending2, sHoCode, sCode, dDate, "Y")
        AddAssessment(sCode & "C1", sDone, sHoCode, sCode, dDate, "N", "Y")
        ' The ZZ prefix files this assessment under another hospital; it must stay off the page
        ' even though its date and doctor match.
        AddAssessment(sCode & "X1", sOtherHospital, "ZZ" & sHoCode, sCode, dDate, "Y")
        ' Same hospital, next day, completed: shows that the date filter holds for the completed
        ' list too.
        AddAssessment(sCode & "X2", sOtherDay, sHoCode, sCode, dDate.AddDays(1), "N")

        Dim sPage As String = Browser.SignedIn(sHoCode).Ask("ReqType=Assessment-Home&Date=" & dDate.ToString("dd/MM/yyyy"))
        ' The page is split at the completed heading, which is written with two spaces. The part
        ' before it is the pending list; the completed list runs from there to DivRightSummary.
        Dim sParts() As String = sPage.Split({"Today's  Completed Assessment"}, StringSplitOptions.None)
        Dim sPendingPart As String = sParts(0), sCompletedPart As String = sParts(1).Split({"DivRightSummary"}, StringSplitOptions.None)(0)

        Assert.Contains(sPending1, sPendingPart)
        Assert.Contains(sPending2, sPendingPart)
        Assert.Contains("PENDING ONE", sPendingPart)
        Assert.Contains("DR WHO " & sCode, sPendingPart)
        Assert.DoesNotContain(sDone, sPendingPart)
        Assert.Contains(sDone, sCompletedPart)
        Assert.Contains("DONE ONE", sCompletedPart)
        Assert.Contains("title='Final Assessment'", sCompletedPart)
        Assert.DoesNotContain(sOtherHospital, sPage)
        Assert.DoesNotContain(sOtherDay, sPage)
        ' The summary counts, in page order, must be 2 pending and 1 completed; the other-hospital
        ' and next-day rows add to neither.
        Dim counts = Regex.Matches(sPage, "SummaryCount'>(\d+)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal({"2", "1"}, counts)
    End Sub

    ''' <summary>
    ''' A missing date and an impossible one, with month 31, must both fall back to today.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("&Date=31-31-2031")>
    Public Sub DashboardWithoutAReadableDateShowsToday(ByVal sDateArgument As String)
        Dim sHoCode As String = NewCode().Substring(0, 6)
        Dim sToday As String = NewPatient("SEEN TODAY"), sYesterday As String = NewPatient("SEEN YESTERDAY")
        ' Nothing as the doctor code means the assessment query's LEFT JOIN must keep these rows.
        AddAssessment(NewCode(), sToday, sHoCode, Nothing, Date.Today, "Y")
        AddAssessment(NewCode(), sYesterday, sHoCode, Nothing, Date.Today.AddDays(-1), "Y")

        Dim sPage As String = Browser.SignedIn(sHoCode).Ask("ReqType=Assessment-Home" & sDateArgument)
        Assert.Contains(sToday, sPage)
        Assert.DoesNotContain(sYesterday, sPage)
    End Sub
End Class
