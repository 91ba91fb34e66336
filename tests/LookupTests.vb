Imports Xunit

''' <summary>
''' Checks the patient card and the doctor and employee look-ups that match a typed word.
''' </summary>
Public Class LookupTests
    <Fact>
    Public Sub PatientCardShowsThePatient()
        Dim sPtNo As String = NewPatient("ROSE MARY")
        ' The visit number and date are passed through; the card echoes V7 in a hidden field.
        Dim sCard As String = Browser.SignedIn().Ask("ReqType=EMR-LoadPatientInfo&pt_no=" & sPtNo & "&VisitSlno=V7&VisitDate=15/12/2026")
        Assert.Contains("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & sPtNo & "</div>", sCard)
        ' The name is stored upper-case but shown in title case, followed by a space.
        Assert.Contains(">Mr. Rose Mary </div>", sCard)
        Assert.Contains("<div id='lblPatDOB'>Male, 03/02/1980</div>", sCard)
        ' 46 years, 10 months, 12 days matches both the stored ages and the span from 03/02/1980
        ' to the visit date 15/12/2026.
        Assert.Contains("<div id='lblPatAge'>46 Years, 10 Months, 12 Days</div>", sCard)
        Assert.Contains(">9845012345</div>", sCard)
        Assert.Contains("id='hdnVisitNo' value='V7'", sCard)
    End Sub

    <Fact>
    Public Sub UnknownPatientHasNoCard()
        ' A number with no patient row gives no card container.
        Dim sPage As String = Browser.SignedIn().Ask("ReqType=EMR-LoadPatientInfo&pt_no=NOSUCH" & NewCode())
        Assert.DoesNotContain("divPatDG", sPage)
    End Sub

    <Fact>
    Public Sub DoctorLookUpMatchesTheWordAndTheDoctorsSpecialty()
        Dim sWord As String = NewCode()
        ' ANN and BOB share one specialty and CID has another. NOBODY shares the first specialty
        ' but not the word.
        Insert("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES (@p0, @p1, @p2), (@p3, @p4, @p2), (@p5, @p6, @p7), (@p8, 'DR NOBODY', @p2)",
               sWord & "A", "DR " & sWord & " ANN", "S" & sWord, sWord & "B", "DR BOB " & sWord, sWord & "C", "DR " & sWord & " CID", "T" & sWord, sWord & "D")
        Dim browser As Browser = Browser.SignedIn()

        ' The lower-cased word still matches all three named doctors, and NOBODY's code never
        ' appears.
        Dim sAll As String = browser.Ask("ReqType=EMR-GetDoctor&Word=" & sWord.ToLower())
        Assert.Contains("InsertDoctorAsscess('DR " & sWord & " ANN','" & sWord & "A');", sAll)
        Assert.Contains("'" & sWord & "B');", sAll)
        Assert.Contains("'" & sWord & "C');", sAll)
        Assert.DoesNotContain(sWord & "D", sAll)

        ' With DoCode B, only doctors of B's specialty come back, so CID drops out. ctrlId is
        ' inserted as the middle argument of each call.
        Dim sSameSpecialty As String = browser.Ask("ReqType=EMR-GetDoctor&Word=" & sWord & "&DoCode=" & sWord & "B&ctrlId=txtDoc")
        Assert.Contains("InsertDoctorAsscess('DR " & sWord & " ANN','txtDoc','" & sWord & "A');", sSameSpecialty)
        Assert.Contains("'" & sWord & "B');", sSameSpecialty)
        Assert.DoesNotContain(sWord & "C", sSameSpecialty)
    End Sub

    <Fact>
    Public Sub EmployeeLookUpListsTheMatchingEmployees()
        Dim sWord As String = NewCode()
        ' The word ends one name and starts another, so the match must work anywhere in the name;
        ' code 3 matches nothing.
        Insert("INSERT INTO EMPMASTER (EM_CODE, EMC_NAME) VALUES (@p0, @p1), (@p2, @p3), (@p4, 'SOMEONE ELSE')",
               sWord & "1", "ANNA " & sWord, sWord & "2", sWord & " BELL", sWord & "3")
        Dim sList As String = Browser.SignedIn().Ask("ReqType=PF_GETEMPLOYEE&Word=" & sWord.ToLower())
        Assert.Contains("InsertDoctor('ANNA " & sWord & "','" & sWord & "1');", sList)
        Assert.Contains("InsertDoctor('" & sWord & " BELL','" & sWord & "2');", sList)
        Assert.DoesNotContain(sWord & "3", sList)
    End Sub
End Class
