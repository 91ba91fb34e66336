Imports Xunit

''' <summary>
''' Exercises the feedback request types of the page: options, patients due for feedback, and the
''' feedback list, over rows each test inserts with its own codes.
''' </summary>
Public Class FeedbackTests
    Private Shared Function Admit(ByVal sPtNo As String, ByVal dDate As Date, Optional ByVal dDischarge As Object = Nothing,
                                  Optional ByVal sDischargeRequest As String = Nothing) As String
        ' Returns the new admission number. The discharge date and the discharge-request flag are
        ' Nothing unless given; bed and room are always B7 and Deluxe.
        Dim sIpNo As String = "IP" & NewCode()
        Insert("INSERT INTO IPADMISS (IP_NO, PT_NO, IPD_DATE, IPD_DISC, IPC_DICREQSTATUS, IPC_BEDNO, IPC_ROOMTYPE) VALUES (@p0, @p1, @p2, @p3, @p4, 'B7', 'Deluxe')",
               sIpNo, sPtNo, dDate, dDischarge, sDischargeRequest)
        Return sIpNo
    End Function

    Private Shared Function Visit(ByVal sPtNo As String, ByVal dDate As Date, ByVal sStatus As String) As String
        Dim sSlNo As String = "V" & NewCode()
        ' Token 41 and first-visit flag R are fixed so the rows can be checked for them; the
        ' status decides whether the visit is listed.
        Insert("INSERT INTO VISITDETL (VSC_SLNO, PT_NO, VSD_DATE, VSC_FIRST, VSN_TOKEN, VSC_STATUS) VALUES (@p0, @p1, @p2, 'R', 41, @p3)", sSlNo, sPtNo, dDate, sStatus)
        Return sSlNo
    End Function

    Private Shared Sub AddFeedback(ByVal sPtNo As String, ByVal sType As String, ByVal sIpNo As String, ByVal sVisitNo As String, ByVal dDate As Date,
                                   Optional ByVal sPending As String = "Y", Optional ByVal sActionStatus As String = "N")
        ' Callers set either sIpNo or sVisitNo. Pending defaults to Y and action to N, the fully
        ' open state.
        Insert("INSERT INTO PATIENTFEEDBACK (PT_NO, PFC_TYPE, IP_NO, VSC_SLNO, PFD_DATE, PFC_PENDSTATUS, PFC_ACTIONSTATUS) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
               sPtNo, sType, sIpNo, sVisitNo, dDate, sPending, sActionStatus)
    End Sub

    <Fact>
    Public Sub OptionsMatchTheWord()
        Dim sWord As String = NewCode()
        ' Two options hold the word at different places and one lacks it. The page is asked with
        ' the word lower-cased, so the test expects a case-blind match.
        Insert("INSERT INTO FEEDBACKOPTION (PFC_OPTION) VALUES (@p0), (@p1), ('NOT THIS ONE')", "CLEAN " & sWord, sWord & " ROOMS")
        Dim sList As String = Browser.SignedIn().Ask("ReqType=FB-GetOptions&Word=" & sWord.ToLower())
        Assert.Contains("SelectOption('CLEAN " & sWord & "',", sList)
        Assert.Contains("SelectOption('" & sWord & " ROOMS',", sList)
        ' Turning each li into a row start lets RowsWith count list items; exactly two may carry
        ' SelectOption.
        Assert.Equal(2, Browser.RowsWith(sList.Replace("<li>", "<tr"), "SelectOption").Length)
    End Sub

    <Fact>
    Public Sub InPatientsAdmittedByTheDateAndNotDischargedWithTheirFeedbackCount()
        ' The list date is three days ago, and the admissions below fall before, on either side
        ' of, and after it.
        Dim dDate As Date = Date.Today.AddDays(-3)
        Dim sStaying As String = NewPatient("STAYING"), sDischarged As String = NewPatient("DISCHARGED"), sLater As String = NewPatient("LATER")
        ' Admitted two days before the list date at 09:00 and never discharged, so this patient
        ' stays. The two feedbacks must show as a count of 2, and the admit date is shown without
        ' the time.
        Dim sIpNo As String = Admit(sStaying, dDate.AddDays(-2).AddHours(9))
        AddFeedback(sStaying, "I", sIpNo, Nothing, Date.Now)
        AddFeedback(sStaying, "I", sIpNo, Nothing, Date.Now)
        ' Discharged the day before the list date, so this patient must not appear.
        Admit(sDischarged, dDate.AddDays(-2), dDate.AddDays(-1))
        ' Admitted after the list date, so this patient is left out as well.
        Admit(sLater, dDate.AddDays(1))

        Dim sPage As String = Browser.SignedIn().Ask("ReqType=FB_GetPatientsForFbGeneration&Type=I&Date=" & dDate.ToString("dd/MM/yyyy"))
        Dim sRows() As String = Browser.RowsWith(sPage, sStaying)
        Assert.Single(sRows)
        Assert.Contains("<td id='ip_No'>" & sIpNo & "</td>", sRows(0))
        Assert.Contains("<td id='admit_Date'>" & dDate.AddDays(-2).ToString("dd/MM/yyyy") & "</td>", sRows(0))
        Assert.Contains("<td style='text-align: center;'>2</td>", sRows(0))
        Assert.DoesNotContain(sDischarged, sPage)
        Assert.DoesNotContain(sLater, sPage)
    End Sub

    <Fact>
    Public Sub DischargeRequestedOnTheDate()
        Dim dDate As Date = Date.Today.AddDays(-5)
        Dim sRequested As String = NewPatient("REQUESTED"), sOtherDay As String = NewPatient("OTHER DAY")
        ' Not discharged and with the request flag Y. The request is at 15:00 on the list date, so
        ' the time must not keep it out.
        Dim sIpNo As String = Admit(sRequested, dDate.AddDays(-4), Nothing, "Y")
        Insert("INSERT INTO DISREQUESTDETL (IP_NO, REQ_DATE) VALUES (@p0, @p1)", sIpNo, dDate.AddHours(15))
        Dim sOtherIpNo As String = Admit(sOtherDay, dDate.AddDays(-4), Nothing, "Y")
        ' Same flag, but the request is the day before, so this patient must not show.
        Insert("INSERT INTO DISREQUESTDETL (IP_NO, REQ_DATE) VALUES (@p0, @p1)", sOtherIpNo, dDate.AddDays(-1))

        Dim sPage As String = Browser.SignedIn().Ask("ReqType=FB_GetPatientsForFbGeneration&Type=D&Date=" & dDate.ToString("dd/MM/yyyy"))
        Assert.Contains("<td>" & sIpNo & "</td>", sPage)
        Assert.DoesNotContain(sOtherDay, sPage)
    End Sub

    <Fact>
    Public Sub OutPatientVisitsOfTheDateInTheListedStatuses()
        Dim sArrived As String = NewPatient("ARRIVED"), sCancelled As String = NewPatient("CANCELLED"), sYesterday As String = NewPatient("YESTERDAY")
        ' Today's visit with status V must show the Arrived legend; status X and yesterday's visit
        ' are left out.
        Dim sVisitNo As String = Visit(sArrived, Date.Now, "V")
        AddFeedback(sArrived, "O", Nothing, sVisitNo, Date.Now)
        Visit(sCancelled, Date.Now, "X")
        Visit(sYesterday, Date.Today.AddDays(-1), "V")

        ' With no Date argument, the list holds today's visits.
        Dim sPage As String = Browser.SignedIn().Ask("ReqType=FB_GetPatientsForFbGeneration&Type=O")
        Dim sRows() As String = Browser.RowsWith(sPage, sArrived)
        Assert.Single(sRows)
        Assert.Contains("Mr. ARRIVED</td>", sRows(0))
        Assert.Contains("<td>41</td>", sRows(0))
        Assert.Contains("<div class='Arrived RowLegend'>Arrived</div>", sRows(0))
        Assert.Contains("<td style='text-align: center;'>1</td>", sRows(0))
        Assert.Contains("<th>Token</th>", sPage)
        Assert.DoesNotContain(sCancelled, sPage)
        Assert.DoesNotContain(sYesterday, sPage)

        ' Asking for yesterday by date brings that visit and drops today's, so the date argument
        ' picks the day.
        Dim sYesterdays As String = Browser.SignedIn().Ask("ReqType=FB_GetPatientsForFbGeneration&Type=O&Date=" & Date.Today.AddDays(-1).ToString("dd/MM/yyyy"))
        Assert.Single(Browser.RowsWith(sYesterdays, sYesterday))
        Assert.DoesNotContain(sArrived, sYesterdays)
    End Sub

    <Fact>
    Public Sub PendingFeedbacksOfTheTypeInTheRangeAndOfOnePatient()
        ' A three-day range, from 40 to 38 days ago; the last day counts in full.
        Dim dFrom As Date = Date.Today.AddDays(-40), dTo As Date = Date.Today.AddDays(-38)
        Dim sPending As String = NewPatient("PENDING"), sActionPending As String = NewPatient("ACTION PENDING"), sClosed As String = NewPatient("CLOSED")
        Dim sBefore As String = NewPatient("BEFORE"), sInPatient As String = NewPatient("IN PATIENT")
        ' Pending feedback on the first day, tied to a visit whose date must show as the consult
        ' date.
        AddFeedback(sPending, "O", Nothing, Visit(sPending, dFrom, "C"), dFrom.AddHours(10))
        ' Feedback closed but action open, at 23:00 on the last day. It must appear, which needs
        ' the day after dTo as the bound.
        AddFeedback(sActionPending, "O", Nothing, Nothing, dTo.AddHours(23), "N", "N")
        ' Both flags closed: it is dropped even though it lies inside the range.
        AddFeedback(sClosed, "O", Nothing, Nothing, dTo, "N", "Y")
        ' One day before the range, so it is left out.
        AddFeedback(sBefore, "O", Nothing, Nothing, dFrom.AddDays(-1))
        AddFeedback(sInPatient, "I", Admit(sInPatient, dFrom), Nothing, dFrom)
        Dim browser As Browser = Browser.SignedIn()
        Dim sRange As String = "ReqType=FB_CANCEL_LIST&Type=O&Date=" & dFrom.ToString("dd/MM/yyyy") & "&TDate=" & dTo.ToString("dd/MM/yyyy")

        Dim sPage As String = browser.Ask(sRange)
        Dim sRows() As String = Browser.RowsWith(sPage, sPending)
        Assert.Single(sRows)
        Assert.Contains("Feedback Pending", sRows(0))
        Assert.Contains("<td>" & dFrom.ToString("dd/MM/yyyy") & "</td>", sRows(0))
        Assert.Contains("Action Pending", Browser.RowsWith(sPage, sActionPending).Single())
        Assert.DoesNotContain(sClosed, sPage)
        Assert.DoesNotContain(sBefore, sPage)
        Assert.DoesNotContain(sInPatient, sPage)

        ' The number is sent without its leading zeros yet must match one row, so the page is
        ' expected to restore the zeros before filtering.
        Dim sOnePatient As String = browser.Ask(sRange & "&PT_NO=" & sPending.TrimStart("0"c))
        ' hdnPfbSlNo marks each feedback row, so exactly one row must remain.
        Assert.Single(Browser.RowsWith(sOnePatient, "hdnPfbSlNo"))
        Assert.Contains(sPending, sOnePatient)
    End Sub
End Class
