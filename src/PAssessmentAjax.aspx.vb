Imports System.Data
Imports System
Imports System.Math
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports Cylaza.Mediware.CAS.Core
Imports System.Web
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext

Partial Class PAssessment_PAssessmentAjax
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Entry point for every request to this page. It returns HTML fragments or plain text that
    ''' client script inserts into the page, not a full page. It first checks the session, then
    ''' routes on ReqType to one private method, and that method writes the response body. An
    ''' unknown or missing ReqType matches no case, so the response is empty. Any exception that
    ''' escapes a handler is logged here. The client then gets whatever was written before the
    ''' failure, which for most handlers is nothing, because they write once at the end.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Fun As New GenFunction
        Dim sFromDate As String = ""
        Dim sToDate As String = ""
        Dim sLists As String = ""
        Dim sFlag As String = ""
        ' Len of a missing session entry (Nothing) is 0, so an absent or empty UserCode gives the
        ' plain text "Session Expired." and no handler runs. Client script can test for that exact
        ' text.
        If Len(Session("UserCode")) <= 0 Then
            Response.Write("Session Expired.")
            Exit Sub
        End If
        Try
            ' The Request indexer searches query string, form, cookies and server variables in
            ' turn, so these keys may come from either GET or POST. The case labels are compared
            ' as exact, case-sensitive strings.
            Select Case Request("ReqType")
                Case "Assessment-Home"
                    ' Date is dd/MM/yyyy text. PA_GetHome falls back to today when it is empty or
                    ' does not parse.
                    PA_GetHome(Request("Date"))
                Case "EMR-LoadPatientInfo"
                    ' pt_no is the patient number to show in the patient card. When no patient
                    ' matches it, nothing is written.
                    EMR_LoadPatientInfo(Request("pt_no"))
                Case "EMR-GetDoctor"
                    ' Word is the partial doctor name typed by the user. DoCode and ctrlId are
                    ' read later from Request inside the handler.
                    EMR_DoctorList(Request("Word"))
                Case "FB-GetOptions"
                    FB_GetOptionList(Request("Word"))
                Case "FB_GetPatientsForFbGeneration"
                    ' Type picks the list: "I" for current inpatients, "D" for discharge requests,
                    ' "O" for outpatient visits. Any other value writes nothing.
                    FB_GetPatientsForFbGeneration(Request("Date"), Request("Type"))
                Case "FB_CANCEL_LIST"
                    ' Arguments are passed explicitly, so the optional defaults of the target are
                    ' not used here. An absent Type arrives as Nothing rather than "I". Because VB
                    ' treats Nothing as equal to "", an absent date still falls back to today.
                    FB_GetPendingFeedBacksForCancel(Request("Date"), Request("TDate"), Request("Type"), Request("PT_NO"), Request("Flag"), Request("Mode"))
                Case "PF_GETEMPLOYEE"
                    ' Reuses the autocomplete markup pattern of the doctor search, but the data
                    ' comes from the employee master.
                    EMR_EmployeeList(Request("Word"))
            End Select

        Catch ex As Exception
            Dim Log As New GenFunction
            ' The method name comes from reflection, so the log records this handler's name
            ' together with the raw URL that caused the failure.
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds an autocomplete dropdown of doctors whose name contains sWord and writes it as a UL
    ''' of links. Each link calls the client function InsertDoctorAsscess with the doctor's name and
    ''' code. When the list is empty the response is an empty string, which the client can use to
    ''' hide the dropdown. A Nothing sWord fails at ToUpper; the catch logs it and nothing is
    ''' written.
    ''' </summary>
    Private Sub EMR_DoctorList(ByVal sWord As String)


        Dim objDoctorBLL As New DoctorBLL
        Dim dtDoctor As New DataTable
        Dim sbDoctor As New StringBuilder
        Dim sCriteria As String

        Try
            ' With DoCode supplied, the list is narrowed to doctors with the same SP_CODE as that
            ' doctor, using a subquery. Single quotes are doubled so the values stay inside SQL
            ' string literals. For example, the word o'ne becomes '%O''NE%'.
            If Request("DoCode") <> "" Then
                sCriteria = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim.Replace("'", "''") & "')"
            Else
                ' The word is upper-cased before the LIKE, so the match is made against the
                ' upper-case form of the typed text.
                sCriteria = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If
            ' The returned table must expose DocName and DoCode columns, because the loops below
            ' read them by those names.
            dtDoctor = objDoctorBLL.GetDatatable(sCriteria, "", "", "")
            ' The list is opened and closed only when rows exist, so an empty result produces no
            ' markup at all.
            If dtDoctor.Rows.Count > 0 Then
                sbDoctor.AppendLine("<Ul>")
            End If
            ' With ctrlId present, the onclick passes three arguments (name, target control id,
            ' code) so the client knows which input to fill. Without it, only name and code are
            ' passed, so the client function must accept both forms.
            If (Request("ctrlId") <> "") Then
                For Each item As DataRow In dtDoctor.Rows
                    ' Regex.Escape makes the typed word a literal pattern, and IgnoreCase matches
                    ' it in any casing. Each match is replaced by a red span holding the
                    ' HTML-encoded word as typed. For example, name ANAND KUMAR with word kum
                    ' shows as ANAND <span>kum</span>AR. Inside the onclick, the name has only its
                    ' single quotes backslash-escaped, while ctrlId is JavaScript-encoded.
                    sbDoctor.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctorAsscess('" + item("DocName").ToString.Replace("'", "\'") + "','" + HttpUtility.JavaScriptStringEncode(Request("ctrlId")) + "','" & item("DoCode") & "');"">" & Regex.Replace(item("DocName").ToString, Regex.Escape(sWord), "<span style='color:red'>" + HttpUtility.HtmlEncode(sWord) + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
            Else


                For Each item As DataRow In dtDoctor.Rows
                    ' Same markup as above without the control id argument. The two loops must be
                    ' changed together to keep the dropdown uniform.
                    sbDoctor.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctorAsscess('" + item("DocName").ToString.Replace("'", "\'") + "','" & item("DoCode") & "');"">" & Regex.Replace(item("DocName").ToString, Regex.Escape(sWord), "<span style='color:red'>" + HttpUtility.HtmlEncode(sWord) + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
            End If

            If dtDoctor.Rows.Count > 0 Then
                sbDoctor.AppendLine("</Ul>")
            End If

            Response.Write(sbDoctor.ToString)
        Catch ex As Exception
            Dim Log As New GenFunction
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Autocomplete of employees by name. It follows the same steps as the doctor list: criteria,
    ''' fetch, UL of highlighted links. Each link calls InsertDoctor with EMPNAME and EMPCODE.
    ''' </summary>
    Private Sub EMR_EmployeeList(ByVal sWord As String)


        Dim objEnployeeBLL As New HouseKeepingBLL
        Dim dtEmployee As New DataTable
        Dim sbEmployee As New StringBuilder
        Dim sCriteria As String

        Try
            ' Unlike the doctor and option criteria, this fragment begins with AND and qualifies
            ' the column with EMPMASTER, because GetEmployee receives it as an additional
            ' condition.
            sCriteria = "  AND EMPMASTER.EMC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            ' "PF" and the empty second argument are passed through to GetEmployee unchanged. The
            ' result must contain EMPNAME and EMPCODE.
            dtEmployee = objEnployeeBLL.GetEmployee("PF", "", sCriteria)
            If dtEmployee.Rows.Count > 0 Then
                sbEmployee.AppendLine("<Ul>")
            End If

            For Each item As DataRow In dtEmployee.Rows
                ' The same case-insensitive highlight as in the doctor list. The first onclick
                ' argument is the employee name with single quotes backslash-escaped, so it stays
                ' inside the JavaScript string literal.
                sbEmployee.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" + item("EMPNAME").ToString.Replace("'", "\'") + "','" & item("EMPCODE") & "');"">" & Regex.Replace(item("EMPNAME").ToString, Regex.Escape(sWord), "<span style='color:red'>" + HttpUtility.HtmlEncode(sWord) + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
            Next

            If dtEmployee.Rows.Count > 0 Then
                sbEmployee.AppendLine("</Ul>")
            End If

            Response.Write(sbEmployee.ToString)
        Catch ex As Exception
            Dim Log As New GenFunction
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Autocomplete of feedback options whose PFC_OPTION text contains the typed word. Each link
    ''' calls SelectOption with the option text and its PFOP_SLNO.
    ''' </summary>
    Private Sub FB_GetOptionList(ByVal sWord As String)


        Dim objFeedBackBLL As New PatientFeedBackBLL
        Dim dtOptions As New DataTable
        Dim sbOptionList As New StringBuilder
        Dim sCriteria As String

        Try
            ' Upper-cased and quote-doubled in the same way as the other searches, so the match is
            ' against the upper-case form of the typed text.
            sCriteria = " PFC_OPTION like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            dtOptions = objFeedBackBLL.GetOptions(sCriteria)
            If dtOptions.Rows.Count > 0 And Not IsNothing(dtOptions) Then
                sbOptionList.AppendLine("<Ul>")
            End If

            For Each item As DataRow In dtOptions.Rows
                ' The highlight keeps the stored option text and wraps only the matched parts in a
                ' red span.
                sbOptionList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectOption('" + item("PFC_OPTION").ToString.Replace("'", "\'") + "','" & item("PFOP_SLNO") & "');"">" & Regex.Replace(item("PFC_OPTION").ToString, Regex.Escape(sWord), "<span style='color:red'>" + HttpUtility.HtmlEncode(sWord) + "</span>", RegexOptions.IgnoreCase) & "</a></li>")
            Next

            If dtOptions.Rows.Count > 0 Then
                sbOptionList.AppendLine("</Ul>")
            End If

            Response.Write(sbOptionList.ToString)
        Catch ex As Exception
            Dim Log As New GenFunction
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fetches pending assessments ("Y" as the second argument). With a patient number, the query
    ''' is limited to that patient and to assessments added today. Without one, the criteria string
    ''' is empty. Request keys are case-insensitive, so Pt_No and PT_NO read the same value.
    ''' </summary>
    Private Sub LoadPendingAssessment()
        Dim obj As New PAssessmentBLL
        Dim dt As New DataTable

        If Request("Pt_No") <> "" Then
            ' Today's date is formatted with the invariant culture, so the dd/MM/yyyy text always
            ' matches the to_date mask, whatever the server culture is.
            dt = obj.GetPendingAssessment("  PATIENTASSESSMENT.PT_NO ='" & Request("PT_NO").Trim.Replace("'", "''") & "' AND Trim(PATIENTASSESSMENT.PAD_ADDDATE)=to_date('" + System.DateTime.Today.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "','dd/MM/yyyy')  ", "Y")
        Else
            dt = obj.GetPendingAssessment("", "Y")
        End If

    End Sub

    ''' <summary>
    ''' Builds the assessment dashboard for one date and the hospital in Session("HoCode"). It has a
    ''' pending table, a completed table and a summary panel with both counts. The two tables come
    ''' from two GetPendingAssessment calls that differ only in the pending flag. The whole fragment
    ''' is written in one Response.Write at the end, so a failure part-way writes nothing.
    ''' </summary>
    Private Sub PA_GetHome(ByVal SerchDate As String)
        Dim genObj As New GenFunction
        Dim objSeting As HospitalSettingsDto
        Dim objPA As New PAssessmentBLL
        Dim dt As New DataTable
        Dim sbHome As New StringBuilder
        Dim objCommonSettingsBL As New SettingsBLL
        objSeting = New HospitalSettingsDto
        Dim sCriteria As String = ""
        Dim SDate As Date

        Dim rowCount As Integer = 0
        Dim iRowCount As Integer

        ' Called before the Try, so anything it throws is not caught by this method's handler;
        ' Page_Load's handler catches it instead.
        genObj.CheckSession()
        Try
            ' An empty date, or text that ConvertToDate rejects, both become today. Otherwise
            ' SDate holds what ConvertToDate produced from the dd/MM/yyyy text.
            If SerchDate = "" Then
                SDate = Date.Today
            ElseIf genObj.ConvertToDate(SerchDate, SDate, "dd/MM/yyyy") = False Then
                SDate = Date.Today
            End If
            ' The settings supply WebImagePath, the base for patient photo URLs.
            objSeting = objCommonSettingsBL.GetHospitalSettings()

            ' Pending rows have PAC_ASSESSMENTPENDING='Y', the session hospital code and an
            ' assessment date equal to SDate. The date is written with the invariant culture to
            ' fit the to_date mask. A missing HoCode makes ToString throw, which is logged, and
            ' nothing is written.
            dt = objPA.GetPendingAssessment("  PATIENTASSESSMENT.PAC_ASSESSMENTPENDING='Y' AND PATIENTASSESSMENT.mh_code='" + Session("HoCode").ToString.Trim + "' and  Trim(PATIENTASSESSMENT.PAD_ASMTDATE)=to_date('" + SDate.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "','dd/MM/yyyy')  ", "Y")

            sbHome.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
            sbHome.AppendLine("   <h1>Today's Pending Assessment</h1>")
            sbHome.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='Height:200px !important' >")

            ' The header has 15 columns, including a hidden PAN_CODE column. Each body row below
            ' writes exactly 15 cells in the same order, so a column change must be made in both
            ' places.
            sbHome.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
            sbHome.AppendLine("    <thead>")
            sbHome.AppendLine("      <tr class='Header'>")
            sbHome.AppendLine("        <th style='text-align: left;'>Sl#</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
            sbHome.AppendLine("        <th></th>")
            sbHome.AppendLine("        <th></th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Patient Name</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Assessment Date</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Expected Admission Date</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Assessment No.</th>")
            sbHome.AppendLine("        <th style='display:none;'>AssessemntNum</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Ip No</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Doctor</th>")
            sbHome.AppendLine("        <th style='text-align: left;'>Mobile No</th>")
            sbHome.AppendLine("        <th style='text-align: left;'> Reason</th>")
            sbHome.AppendLine("        <th style='text-align: left;'> Status</th>")
            sbHome.AppendLine("        <th>&nbsp;</th>")
            sbHome.AppendLine("      </tr>")
            sbHome.AppendLine("     </thead>")
            sbHome.AppendLine("     <tbody >")
            rowCount = 0
            ' rowCount numbers the rows (Sl#) and is reused later as the pending count in the
            ' summary panel.
            For Each dr As DataRow In dt.Rows
                rowCount = rowCount + 1
                sbHome.AppendLine("<tr>")
                sbHome.AppendLine("<td style='text-align: left;'>" + CStr(rowCount) + "</td>")
                sbHome.AppendLine("<td style='text-align: left;'>" & dr("PT_NO") & "</td>")
                sbHome.AppendLine("<td style='text-align: left;'></td>")
                sbHome.AppendLine("<td style='text-align: left;'></td>")
                ' One cell holds both the photo and the patient name. It is opened here and closed
                ' after the name. A null PatientPhoto uses the placeholder image. Otherwise the
                ' URL is WebImagePath + "/PatientPhoto/" + the stored file name.
                If IsDBNull(dr("PatientPhoto")) Then
                    sbHome.AppendLine("<td style='width:20px;  white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;'><img src='../img/nophoto.png' class='PInfoTd'   style='width:20px; ' id='imgPatient'/>")
                Else
                    sbHome.AppendLine("<td  data-Photo=" & dr("PT_NO") & "><img   src='" + objSeting.WebImagePath + "/PatientPhoto/" & dr("PatientPhoto") & "' class='PInfoTd' style='width:20px;vertical-align: bottom;  white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;' id='imgPatient'/>")
                End If
                sbHome.AppendLine("" & dr("PATIENTNAME") & "</td>")
                sbHome.AppendLine("<td style='text-align: left;'>" & dr("AssessmentDate") & "</td>")
                sbHome.AppendLine("<td style='text-align: left;'>" & dr("EXP_ADMISSIONDATE") & "</td>")
                sbHome.AppendLine("<td style='text-align: left;'>" & dr("PAC_ASSMENTNO") & "</td>")
                ' PAN_CODE is written into a hidden cell so client script can read it from the row
                ' without showing it.
                sbHome.AppendLine("<td style='display:none;'>" & dr("PAN_CODE") & "</td>")
                sbHome.AppendLine("<td style='text-align: left;'>" & dr("IP_NO") & "</td>")
                sbHome.AppendLine("<td style='text-align: left; white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;'>" & dr("DOCTORNAME") & "</td>")
                sbHome.AppendLine("<td style='text-align: left;'>" & dr("PTC_MOBILE") & "</td>")
                sbHome.AppendLine("<td style='text-align: left; white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;'>" & dr("AssessmentReason") & "</td>")
                ' data-ptno carries the patient number for the PLink click handler that opens the
                ' assessment.
                sbHome.AppendLine("<td style='text-align: left;'><div data-ptno=" & dr("PT_NO") & " class='PLink Completed RowLegend'>Pending</div></td>")
                ' The cancel cell carries two keys for the cancel button: data-AssNo holds
                ' PAN_CODE and data-AssCode holds PAC_ASSMENTNO.
                sbHome.AppendLine("<td class='Cancel'  data-AssNo=" & dr("PAN_CODE") & " data-AssCode=" & dr("PAC_ASSMENTNO") & "><img src='../Img/Clear.png' style='margin-top: 0px;' class='btnCanAssessment NewButton' /></td>")
                sbHome.AppendLine("</tr>")
            Next

            ' With no rows, a single message row is written. Its colspan of 20 is wider than the
            ' 15 columns, so it spans the full width.
            If rowCount = 0 Then
                sbHome.AppendLine("<tr  class='Header'>")
                sbHome.AppendLine("<td colspan='20' style='text-align:center'>No Pending Assessments Available !</td>")
                sbHome.AppendLine("</tr>")
            End If
            sbHome.AppendLine("        </tbody></table>")
            sbHome.AppendLine("    </div>")
            dt.Clear()
            ' The second query differs only in PAC_ASSESSMENTPENDING='N' and the "N" argument. The
            ' same date and hospital filters apply, so both tables describe the same day.
            dt = objPA.GetPendingAssessment("  PATIENTASSESSMENT.PAC_ASSESSMENTPENDING='N' AND PATIENTASSESSMENT.mh_code='" + Session("HoCode").ToString.Trim + "'  AND Trim(PATIENTASSESSMENT.PAD_ASMTDATE)=to_date('" + SDate.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "','dd/MM/yyyy')  ", "N")
            sbHome.AppendLine("   <h1>Today's  Completed Assessment</h1>")
            sbHome.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted' style='Height:204px !important' >")
            ' The completed table has 14 columns. It has no cancel column, so rows below write 14
            ' cells.
            sbHome.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
            sbHome.AppendLine("    <thead>")
            sbHome.AppendLine("      <tr class='Header'>")
            sbHome.AppendLine("        <th align='center'>Sl#</th>")
            sbHome.AppendLine("        <th>  Patient ID</th>")
            sbHome.AppendLine("        <th></th>")
            sbHome.AppendLine("        <th></th>")
            sbHome.AppendLine("        <th>Patient Name</th>")
            sbHome.AppendLine("        <th>Assessment Date</th>")
            sbHome.AppendLine("        <th>Expected Admission Date</th>")
            sbHome.AppendLine("        <th>Assessment No.</th>")
            sbHome.AppendLine("        <th style='display:none;'>Assessemnt num</th>")
            sbHome.AppendLine("        <th >Ip No</th>")
            sbHome.AppendLine("        <th>Doctor</th>")
            sbHome.AppendLine("        <th>Mobile No</th>")
            sbHome.AppendLine("        <th>Reason</th>")
            sbHome.AppendLine("        <th>Status</th>")
            sbHome.AppendLine("      </tr>")
            sbHome.AppendLine("     </thead>")
            sbHome.AppendLine("     <tbody >")
            iRowCount = 0
            ' iRowCount numbers completed rows and becomes the completed count in the summary.
            For Each dr As DataRow In dt.Rows
                iRowCount = iRowCount + 1
                sbHome.AppendLine("<tr>")
                sbHome.AppendLine("<td>" + CStr(iRowCount) + "</td>")
                sbHome.AppendLine("<td>" & dr("PT_NO") & "</td>")
                sbHome.AppendLine("<td></td>")
                sbHome.AppendLine("<td></td>")
                If IsDBNull(dr("PatientPhoto")) Then
                    sbHome.AppendLine("<td style=' white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;'><img src='../img/nophoto.png' class='PInfoTd'   style='width:20px;white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;' id='imgPatient'/>")
                Else
                    sbHome.AppendLine("<td  data-Photo=" & dr("PT_NO") & "><img   src='" + objSeting.WebImagePath + "/PatientPhoto/" & dr("PatientPhoto") & "' class='PInfoTd' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                sbHome.AppendLine("" & dr("PATIENTNAME") & "</td>")
                sbHome.AppendLine("<td>" & dr("AssessmentDate") & "</td>")
                sbHome.AppendLine("<td>" & dr("EXP_ADMISSIONDATE") & "</td>")
                sbHome.AppendLine("<td>" & dr("PAC_ASSMENTNO") & "</td>")
                sbHome.AppendLine("<td style='display:none;'>" & dr("PAN_CODE") & "</td>")
                sbHome.AppendLine("<td >" & dr("IP_NO") & "</td>")
                sbHome.AppendLine("<td style='white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;'>" & dr("DOCTORNAME") & "</td>")
                sbHome.AppendLine("<td>" & dr("PTC_MOBILE") & "</td>")
                sbHome.AppendLine("<td style=' white-space:  nowrap;text-overflow: ellipsis; max-width: 100px;'>" & dr("AssessmentReason") & "</td>")
                Dim Final As String = ""
                ' A "Y" final-assessment flag adds an F badge before the Completed label. Any
                ' other value adds nothing.
                If dr("PAC_FINALASSESSMENT") = "Y" Then
                    Final = "<span title='Final Assessment' class='FilanAssessment'>F</span>"
                End If
                ' data-ptno lets the same PLink handler open completed assessments.
                sbHome.AppendLine("<td>" & Final & "<div data-ptno=" & dr("PT_NO") & " class='Arrived Legend LGShadow PLink'>Completed</div></td>")
                sbHome.AppendLine("</tr>")
            Next
            If iRowCount = 0 Then
                sbHome.AppendLine("<tr class='Header'>")
                sbHome.AppendLine("<td colspan='20' style='text-align:center'  >No Completed Assessments Available !</td>")
                sbHome.AppendLine("</tr>")
            End If
            sbHome.AppendLine("        </tbody></table>")
            sbHome.AppendLine("    </div>")
            sbHome.AppendLine(" </div>")

            Dim Pending As Integer = 0
            Dim PendingNotes As String = ""
            Dim dtAllApp As New DataTable()
            ' The summary panel reports the row counts of the two tables as rendered: rowCount for
            ' pending and iRowCount for completed.
            sbHome.AppendLine("         <div id='DivRightSummary'  class='LGShadow' >                  ")
            sbHome.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Informations</h1>             ")
            sbHome.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sbHome.AppendLine("     <div class='SummaryMain'>                                        ")
            sbHome.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & rowCount & "</div>")
            sbHome.AppendLine("         <div class='SummaryNote'>Pending Assessment</div>          ")
            sbHome.AppendLine("     </div>")
            sbHome.AppendLine("     <div class='SummaryMain'>                                        ")
            sbHome.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & iRowCount & "</div>")
            sbHome.AppendLine("         <div class='SummaryNote'>Completed Assessment</div>        ")
            sbHome.AppendLine("     </div>")
            sbHome.AppendLine(" </div> ")
            ' Written only after all three parts are built, so the client receives either the
            ' whole dashboard or nothing.
            Response.Write(sbHome.ToString)

        Catch ex As Exception
            Dim Log As New GenFunction
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists pending feedback records for the logged-in user over a date range, with one checkbox
    ''' per row so the client can select records to close. The hidden input in each row carries the
    ''' record's fb_pfbSlNo, which the client reads for checked rows. Columns depend on Type: "O"
    ''' adds a consulting date, and "I" adds IP number, admission and discharge dates.
    ''' </summary>
    Private Sub FB_GetPendingFeedBacksForCancel(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Type As String = "I", Optional ByVal PatientId As String = "", Optional ByVal Flag As String = "", Optional ByVal Mode As String = "")

        Dim genObj As New GenFunction
        Dim objSeting As HospitalSettingsDto
        Dim objPatientBLL As New PatientBLL
        Dim objFeedBackBLL As New PatientFeedBackBLL
        Dim objAppBLL As New OutPatientBLL
        Dim objCommonSettingsBL As New SettingsBLL
        Dim objAppDetl As New AppointmentBLL
        Dim dtSymp As New DataTable
        Dim dtProb As New DataTable
        Dim dt As New DataTable
        Dim sbPat As New StringBuilder
        Dim rAppNo As Integer
        Dim refObj As ReferenceBLL
        Dim FDate As Date
        Dim TDate As Date
        Dim sCriteria As String = ""
        Dim rowCount As Integer = 0
        Dim iRowCount As Integer
        Dim dtInv As New DataTable
        Dim objInvBL As New InvestigationBLL
        Dim dtPrinc As DataTable
        Dim dtDoc As DataTable
        Dim objDocBL As New DoctorBLL
        refObj = New ReferenceBLL
        objInvBL = New InvestigationBLL
        objDocBL = New DoctorBLL
        genObj.CheckSession()
        dtPrinc = New DataTable
        dtDoc = New DataTable
        Dim sCode As String
        objCommonSettingsBL = New SettingsBLL
        objSeting = New HospitalSettingsDto
        Dim objIPBLL As New InPatientBLL
        Dim InstructionDetl As String = ""
        Dim dtOPVisit As New DataTable
        Dim dtIn As New DataTable
        Dim rowCountIP As Integer = 0
        Try

            ' An empty or unparsable From date becomes today.
            If FromDate = "" Then
                FDate = Date.Today
            ElseIf genObj.ConvertToDate(FromDate, FDate, "dd/MM/yyyy") = False Then
                FDate = Date.Today
            End If
            ' An empty or unparsable To date becomes the From date. With neither supplied, the
            ' range is today to today.
            If ToDate = "" Then
                TDate = FDate
            ElseIf genObj.ConvertToDate(ToDate, TDate, "dd/MM/yyyy") = False Then
                TDate = FDate
            End If

            ' A supplied patient id is passed through PatientNumberConvert before it is used as a
            ' filter. An empty id is left empty.
            If PatientId <> "" Then
                PatientId = objPatientBLL.PatientNumberConvert(PatientId)
            End If
            dtIn.Clear()
            dtOPVisit.Clear()
            dt.Clear()

            ' Results are scoped to the session user. "PendingAll" selects the list kind, and Flag
            ' and the converted patient id are passed through as filters.
            dt = objFeedBackBLL.GetFeedBackList(CStr(Session("UserCode")), FDate, TDate, Type, "PendingAll", PatientId, Flag, "")

            objSeting = objCommonSettingsBL.GetHospitalSettings()

            sbPat.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
            ' Only "O" and "I" produce a heading. Any other Type gets a table with no h1.
            If Type = "O" Then
                sbPat.AppendLine("   <h1>Pending <span class='SelList'>OP Patient</span> Feedbacks </h1>")
            ElseIf Type = "I" Then
                sbPat.AppendLine("   <h1>Pending <span class='SelList'>IP Patient</span> Feedbacks </h1>")
            End If
            sbPat.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='height:362px'>")
            sbPat.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
            sbPat.AppendLine("    <thead>")
            sbPat.AppendLine("      <tr>")
            sbPat.AppendLine("        <th align='center'>Sl#</th>")
            sbPat.AppendLine("        <th>Patient ID</th>")
            sbPat.AppendLine("        <th>Patient Name</th>")
            sbPat.AppendLine("        <th>Age/Gender</th>")
            sbPat.AppendLine("        <th>Type</th>")
            ' IP number, admitted date and discharge date are added for "I" in both header and
            ' rows under the same condition, which keeps the columns aligned: 12 columns for "O"
            ' and 14 for "I".
            If Type = "I" Then
                sbPat.AppendLine("        <th>IP No</th>")
            End If

            sbPat.AppendLine("        <th></th>")
            sbPat.AppendLine("        <th>Feedback Date</th>")
            If Type = "O" Then
                sbPat.AppendLine("        <th>Consulting Date</th>")
            ElseIf Type = "I" Then
                sbPat.AppendLine("        <th>Admitted Date</th>")
                sbPat.AppendLine("        <th>Discharge Date</th>")
            End If
            sbPat.AppendLine("        <th>Status</th>")
            sbPat.AppendLine("        <th width='5%'>&nbsp;</th>")
            sbPat.AppendLine("        <th>Close</th>")
            sbPat.AppendLine("        <th>&nbsp;</th>")
            sbPat.AppendLine("      </tr>")
            sbPat.AppendLine("     </thead>")
            sbPat.AppendLine("     <tbody >")
            rowCount = 0
            For Each dr As DataRow In dt.Rows
                rowCount = rowCount + 1
                sbPat.AppendLine("<tr>")
                sbPat.AppendLine("<td>" + CStr(rowCount) + "</td>")
                sbPat.AppendLine("<td>" & dr("fb_PtNo") & "</td>")
                sbPat.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")


                If IsDBNull(dr("PATIENTPHOTO")) Then
                    sbPat.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else

                    sbPat.AppendLine("<img src='" + objSeting.WebImagePath + "/PatientPhoto/" & dr("PATIENTPHOTO") & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                ' The alias has its dots removed and then gets ". " appended. For example, "Mr."
                ' and the name give "Mr. " followed by the name. An empty alias leaves a leading
                ' ". ".
                sbPat.AppendLine("" & dr("fb_AliasName").ToString.Replace(".", "") + ". " & dr("fb_PtName") & "</td>")
                ' Each of years, months and days is shown only when it is not null and above zero.
                ' For example, 2 years, 0 months, 5 days gives "2Y 5D". All zero leaves only " / "
                ' and the gender.
                Dim FBAge As String = ""
                If Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0 Then
                    FBAge = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                End If
                If Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0 Then
                    FBAge &= "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                End If
                If Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0 Then
                    FBAge &= "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                End If
                ' GetGender turns the stored sex code into display text.
                sbPat.AppendLine("<td>" & FBAge + " / " + genObj.GetGender(dr("Sex")) & "</td>")
                sbPat.AppendLine("<td>" & dr("fb_Type") & "</td>")
                If Type = "I" Then
                    sbPat.AppendLine("<td>" & dr("fb_IpNo") & "</td>")
                End If

                sbPat.AppendLine("<td></td>")

                sbPat.AppendLine("<td>" & dr("fb_editDate") & "</td>")
                If Type = "O" Then
                    sbPat.AppendLine("<td>" & dr("consultOrDischDate") & "</td>")
                ElseIf Type = "I" Then
                    sbPat.AppendLine("<td>" & dr("fb_AdmnDate") & "</td>")
                    sbPat.AppendLine("<td>" & dr("fb_DiscDate") & "</td>")
                End If
                Dim Status As String = ""

                ' A pending-feedback flag of "Y" takes priority. Only otherwise does an action
                ' status of "N" show Action Pending. When neither holds, no cell is written for
                ' this column.
                If dr("fb_PendStatus") = "Y" Then
                    sbPat.AppendLine("<td><div class='Completed RowLegend'>Feedback Pending</div></td>")
                ElseIf dr("fb_ActionStatus") = "N" Then
                    sbPat.AppendLine("<td><div class='Arrived RowLegend'>Action Pending</div></td>")
                End If
                sbPat.AppendLine("<td></td>")
                ' The checkbox sits under the Close header. The client pairs each checked box with
                ' the hidden fb_pfbSlNo in the next cell of the same row.
                sbPat.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' style='border-left: 3px solid #F00; !important' /></td>")
                sbPat.AppendLine("<td>   <input type ='hidden' id='hdnPfbSlNo' value=" & dr("fb_pfbSlNo") & " /></td>")
                Status = ""
                sbPat.AppendLine("</tr>")
            Next
            ' The empty-row colspan matches the column count of each type: 12 for "O" and 14 for
            ' "I".
            If rowCount = 0 Then
                sbPat.AppendLine("<tr>")
                If Type = "O" Then
                    sbPat.AppendLine("<td colspan='12' style='text-align:center'>No Feedbacks !</td>")
                ElseIf Type = "I" Then
                    sbPat.AppendLine("<td colspan='14' style='text-align:center'>No Feedbacks !</td>")
                End If

                sbPat.AppendLine("</tr>")
            End If
            sbPat.AppendLine("        </tbody></table>")
            sbPat.AppendLine("    </div>")
            sbPat.AppendLine(" </div>")
            Response.Write(sbPat.ToString)

        Catch ex As Exception
            Dim Log As New GenFunction
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Registers a client script block through ScriptManager. With addScriptTag True, the script is
    ''' wrapped in a jQuery document-ready function; the script tags themselves come from the final
    ''' True argument. The key is the current time to the second plus the next Rnd value, so two
    ''' calls in the same second still get distinct keys and both blocks are kept.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If (addScriptTag) Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub

    ''' <summary>
    ''' Lists patients who can receive feedback for one date, with a checkbox and a feedback count
    ''' per row. Type "I" shows inpatients admitted on or before the date and not yet discharged.
    ''' Type "D" shows inpatients with a discharge request made on that date. Type "O" shows
    ''' outpatient visits on that date. Any other Type writes nothing.
    ''' </summary>
    Private Sub FB_GetPatientsForFbGeneration(ByVal FromDate As String, ByVal Type As String)
        Dim genObj As New GenFunction
        Dim objSeting As HospitalSettingsDto
        Dim objPatientBLL As New PatientBLL
        Dim objFeedBackBLL As New PatientFeedBackBLL
        Dim objAppBLL As New OutPatientBLL
        Dim objCommonSettingsBL As New SettingsBLL
        Dim objAppDetl As New AppointmentBLL
        Dim dtSymp As New DataTable
        Dim dtProb As New DataTable
        Dim objIPBLL As New InPatientBLL
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim dt2 As New DataTable
        Dim dtIn As New DataTable
        Dim dtOPVisit As New DataTable
        Dim sbPat As New StringBuilder
        Dim rAppNo As Integer
        Dim refObj As ReferenceBLL
        Dim FDate As Date
        Dim sCriteria As String = ""
        Dim rowCount As Integer = 0
        Dim iRowCount As Integer
        Dim dtInv As New DataTable
        Dim objInvBL As New InvestigationBLL
        Dim dtPrinc As DataTable
        Dim dtDoc As DataTable
        Dim objDocBL As New DoctorBLL
        refObj = New ReferenceBLL
        objInvBL = New InvestigationBLL
        objDocBL = New DoctorBLL
        genObj.CheckSession()
        dtPrinc = New DataTable
        dtDoc = New DataTable
        Dim sCode As String
        objCommonSettingsBL = New SettingsBLL
        objSeting = New HospitalSettingsDto
        Dim InstructionDetl As String = ""
        Dim rowCountIP As Integer = 0
        Try
            ' An empty or unparsable date becomes today.
            If FromDate = "" Then
                FDate = Date.Today
            ElseIf genObj.ConvertToDate(FromDate, FDate, "dd/MM/yyyy") = False Then
                FDate = Date.Today
            End If

            objSeting = objCommonSettingsBL.GetHospitalSettings()

            Select Case Type
                Case "I"
                    ' TRUNC drops the time part so any admission on or before FDate qualifies.
                    ' Null IPD_DISC and IPC_STATUS restrict the list to patients still admitted.
                    dt1 = objFeedBackBLL.GetInPatientListFrontDesk("AND TRUNC(IPADMISS.IPD_DATE) <= TO_DATE ('" + FDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "',  'dd/MM/yyyy') AND IPADMISS.IPD_DISC is null AND IPADMISS.IPC_STATUS is null", "")
                    sbPat.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    sbPat.AppendLine("   <h1>IP Patients List</h1>")
                    sbPat.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='height:362px'>")
                    sbPat.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                    sbPat.AppendLine("    <thead>")
                    sbPat.AppendLine("      <tr>")
                    sbPat.AppendLine("        <th></th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th align='center'>Sl#</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Patient ID</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Patient Name</th>")
                    sbPat.AppendLine("        <th>Age/Gender</th>")
                    sbPat.AppendLine("        <th>IP No</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>BedNo</th>")
                    sbPat.AppendLine("        <th>Room Type</th>")
                    sbPat.AppendLine("        <th>Admitted Date</th>")
                    sbPat.AppendLine("        <th width='5%'>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Feedback count</th>")
                    sbPat.AppendLine("      </tr>")
                    sbPat.AppendLine("     </thead>")
                    sbPat.AppendLine("     <tbody >")
                    rowCount = 0

                    ' Select with no filter returns every row as an array, in table order.
                    For Each dr1 As DataRow In dt1.Select()
                        rowCount = rowCount + 1

                        sbPat.AppendLine("<tr>")
                        ' The selection checkbox is the first cell of each row, under the empty
                        ' first header.
                        sbPat.AppendLine("<td>  <input id='chkTick' class='chk' style='border-left: 3px solid #F00; !important' type='checkbox' /></td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td>" + CStr(rowCount) + "</td>")
                        sbPat.AppendLine("<td></td>")
                        ' In this branch the patient number, IP number and admission date cells
                        ' carry ids pt_No, ip_No and admit_Date. The D branch writes the same
                        ' values without ids.
                        sbPat.AppendLine("<td id='pt_No'>" & dr1("pt_no") & "</td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")

                        If IsDBNull(dr1("PatientPhoto")) Then
                            sbPat.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            sbPat.AppendLine("<td><img src='" + objSeting.WebImagePath + "/PatientPhoto/" & dr1("PatientPhoto") & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        sbPat.AppendLine("" & dr1("PatientName") & "</td>")

                        Dim PatAge As String = ""
                        ' Age uses the PTN_ columns of the inpatient list, with the same rule as
                        ' elsewhere: a part is shown only when it is not null and above zero.
                        If Not IsDBNull(dr1("PTN_YEARAGE")) AndAlso dr1("PTN_YEARAGE") > 0 Then
                            PatAge = "<span style='color:orangered;'>" & dr1("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(dr1("PTN_MONTHAGE")) AndAlso dr1("PTN_MONTHAGE") > 0 Then
                            PatAge &= "<span style='color:orangered;'>" & dr1("PTN_MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(dr1("PTN_DAYAGE")) AndAlso dr1("PTN_DAYAGE") > 0 Then
                            PatAge &= "<span style='color:orangered;'>" & dr1("PTN_DAYAGE") & "</span>" & "D"
                        End If

                        sbPat.AppendLine("<td>" & PatAge + " / " + genObj.GetGender(dr1("PTC_SEX")) & "</td>")
                        sbPat.AppendLine("<td id='ip_No'>" & dr1("IP_NO") & "</td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td>" & dr1("BedNo") & "</td>")
                        sbPat.AppendLine("<td>" & dr1("RoomType") & "</td>")

                        sbPat.AppendLine("<td id='admit_Date'>" & dr1("AdmitDate") & "</td>")
                        InstructionDetl = ""
                        sbPat.AppendLine("<td></td>")

                        ' count is a column of the returned list, shown as the number of feedbacks
                        ' for the patient.
                        sbPat.AppendLine("<td style='text-align: center;'>" & dr1("count") & "</td>")
                        InstructionDetl &= "data-ptno='" & dr1("PTC_MOBILE") & "' "
                        InstructionDetl = ""
                        sbPat.AppendLine("</tr>")

                    Next
                    If rowCount = 0 Then
                        sbPat.AppendLine("<tr>")
                        sbPat.AppendLine("<td colspan='12' style='text-align:center'>No IP Patients !</td>")
                        sbPat.AppendLine("</tr>")
                    End If
                    sbPat.AppendLine("        </tbody></table>")
                    sbPat.AppendLine("    </div>")
                    sbPat.AppendLine(" </div>")
                    Response.Write(sbPat.ToString)

                Case "D"
                    ' Discharge-request patients have IPC_DICREQSTATUS='Y' and an IP_NO that
                    ' appears in DISREQUESTDETL with a request date, time removed, equal to FDate.
                    dt1 = objFeedBackBLL.GetInPatientListFrontDesk("AND  IPADMISS.IPC_DICREQSTATUS ='Y' AND IPADMISS.IP_NO in (SELECT IP_NO FROM DISREQUESTDETL WHERE TRUNC(DISREQUESTDETL.REQ_DATE) =TO_DATE ('" + FDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "',  'dd/MM/yyyy')) ", "")
                    sbPat.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='height: 408px;width:100%;'>")
                    sbPat.AppendLine("   <h1>Discharge Requested IP Patients List</h1>")
                    sbPat.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='height:362px'>")
                    sbPat.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                    sbPat.AppendLine("    <thead>")
                    sbPat.AppendLine("      <tr>")
                    sbPat.AppendLine("        <th>$</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th align='center'>Sl#</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Patient ID</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Patient Name</th>")
                    sbPat.AppendLine("        <th>Age/Gender</th>")
                    sbPat.AppendLine("        <th>IP No</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>")
                    sbPat.AppendLine("        <th>BedNo</th>")
                    sbPat.AppendLine("        <th>Room Type</th>")
                    sbPat.AppendLine("        <th>Admitted Date</th>")
                    sbPat.AppendLine("        <th width='5%'>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Feedback Count</th>")
                    sbPat.AppendLine("      </tr>")
                    sbPat.AppendLine("     </thead>")
                    sbPat.AppendLine("     <tbody >")
                    rowCount = 0
                    For Each dr1 As DataRow In dt1.Select()
                        rowCount = rowCount + 1

                        sbPat.AppendLine("<tr>")
                        ' Same row layout as the "I" branch: checkbox, Sl#, patient number, photo
                        ' and name, age/gender, IP number, bed, room type, admission date and
                        ' feedback count.
                        sbPat.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td>" + CStr(rowCount) + "</td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td>" & dr1("pt_no") & "</td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle' width:10%>")

                        If IsDBNull(dr1("PatientPhoto")) Then
                            sbPat.AppendLine("<td><img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            sbPat.AppendLine("<td><img src='" + objSeting.WebImagePath + "/PatientPhoto/" & dr1("PatientPhoto") & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        sbPat.AppendLine("" & dr1("PatientName") & "</td>")

                        Dim PatAge As String = ""
                        If Not IsDBNull(dr1("PTN_YEARAGE")) AndAlso dr1("PTN_YEARAGE") > 0 Then
                            PatAge = "<span style='color:orangered;'>" & dr1("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(dr1("PTN_MONTHAGE")) AndAlso dr1("PTN_MONTHAGE") > 0 Then
                            PatAge &= "<span style='color:orangered;'>" & dr1("PTN_MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(dr1("PTN_DAYAGE")) AndAlso dr1("PTN_DAYAGE") > 0 Then
                            PatAge &= "<span style='color:orangered;'>" & dr1("PTN_DAYAGE") & "</span>" & "D"
                        End If

                        sbPat.AppendLine("<td>" & PatAge + " / " + genObj.GetGender(dr1("PTC_SEX")) & "</td>")
                        sbPat.AppendLine("<td>" & dr1("IP_NO") & "</td>")
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td>" & dr1("BedNo") & "</td>")
                        sbPat.AppendLine("<td>" & dr1("RoomType") & "</td>")
                        sbPat.AppendLine("<td>" & dr1("AdmitDate") & "</td>")
                        InstructionDetl = ""

                        sbPat.AppendLine("<td></td>")
                        Dim Status As String = ""

                        sbPat.AppendLine("<td style='text-align: center;'>" & dr1("count") & "</td>")
                        InstructionDetl &= "data-ptno='" & dr1("PTC_MOBILE") & "' "

                        InstructionDetl = ""
                        sbPat.AppendLine("</tr>")

                    Next
                    If rowCount = 0 Then
                        sbPat.AppendLine("<tr>")
                        sbPat.AppendLine("<td colspan='16' style='text-align:center'>No IP Patients !</td>")
                        sbPat.AppendLine("</tr>")
                    End If
                    sbPat.AppendLine("        </tbody></table>")
                    sbPat.AppendLine("    </div>")
                    sbPat.AppendLine(" </div>")
                    Response.Write(sbPat.ToString)

                Case "O"


                    ' Outpatient visits are matched on the visit date alone, because TRUNC removes
                    ' the time, so every visit on FDate is returned before the status filter
                    ' below.
                    dt = objFeedBackBLL.GetOutPatientList(" AND TRUNC(visitdetl.vsd_date) = TO_DATE ('" + FDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "',  'dd/MM/yyyy')", "")
                    sbPat.AppendLine(" <div id='DivDashBoardApp' class='LGShadow' style='height: 408px;width:100%;'>")
                    sbPat.AppendLine("    <h1>OP Patients List</h1>")
                    sbPat.AppendLine("        <div id='DivAppList' style='height:362px'>")

                    sbPat.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>  ")

                    sbPat.AppendLine("    <thead>")
                    sbPat.AppendLine("      <tr>")
                    sbPat.AppendLine("        <th align='center'>$</th>  ")
                    sbPat.AppendLine("        <th align='center'>Sl#</th>")
                    sbPat.AppendLine("        <th>&nbsp;</th>    ")
                    sbPat.AppendLine("        <th>&nbsp;</th>    ")
                    sbPat.AppendLine("        <th>Patient ID</th>")
                    sbPat.AppendLine("        <th>Patient Name</th>")
                    sbPat.AppendLine("        <th>Age/Gender</th>")
                    sbPat.AppendLine("        <th>Type</th>")
                    sbPat.AppendLine("        <th>Nationality</th>")
                    ' The Token column is added only in token appointment mode. The rows test the
                    ' same setting, so header and cells stay aligned.
                    If objSeting.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        sbPat.AppendLine("        <th>Token</th>")
                    End If
                    sbPat.AppendLine("        <th>Arrived Time</th>")
                    sbPat.AppendLine("        <th>Status</th>")
                    sbPat.AppendLine("        <th width='5%'>&nbsp;</th>")
                    sbPat.AppendLine("        <th>Feedback Count</th>")
                    sbPat.AppendLine("      </tr>")
                    sbPat.AppendLine("     </thead>")
                    sbPat.AppendLine("     <tbody>")
                    rowCount = 0
                    ' Only visits with status V, A, P or C are listed, so rowCount and the empty
                    ' message refer to this filtered set.
                    For Each dr1 As DataRow In dt.Select("VSC_STATUS in ('V','A','P','C')")

                        rowCount = rowCount + 1
                        sbPat.AppendLine("<tr>")
                        sbPat.AppendLine("<td>  <input id='chkTick' class='chk' type='checkbox' /></td>")
                        sbPat.AppendLine("<td>" + CStr(rowCount) + "</td>")
                        sbPat.AppendLine("<td>&nbsp;</td>")
                        sbPat.AppendLine("<td>&nbsp;</td>")
                        sbPat.AppendLine("<td>" & dr1("PT_NO") & "</td>")
                        sbPat.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")


                        If IsDBNull(dr1("PATIENTPHOTO")) Then
                            sbPat.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else

                            sbPat.AppendLine("<img src='" + objSeting.WebImagePath + "/PatientPhoto/" & dr1("PATIENTPHOTO") & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If
                        ' The alias is given a trailing ". " in the same way as the feedback list.
                        sbPat.AppendLine("" & dr1("sac_alias").ToString.Replace(".", "") + ". " & dr1("PATIENTNAME") & "</td>")
                        Dim PatAge As String = ""
                        If Not IsDBNull(dr1("PTN_YEARAGE")) AndAlso dr1("PTN_YEARAGE") > 0 Then
                            PatAge = "<span style='color:orangered;'>" & dr1("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                        ' Years come from PTN_YEARAGE, but months and days come from MONTHAGE and
                        ' DAYAGE, the column names this list returns.
                        If Not IsDBNull(dr1("MONTHAGE")) AndAlso dr1("MONTHAGE") > 0 Then
                            PatAge &= "<span style='color:orangered;'>" & dr1("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(dr1("DAYAGE")) AndAlso dr1("DAYAGE") > 0 Then
                            PatAge &= "<span style='color:orangered;'>" & dr1("DAYAGE") & "</span>" & "D"
                        End If
                        sbPat.AppendLine("<td>" & PatAge + " / " + genObj.GetGender(dr1("PTC_SEX")) & "</td>")

                        ' VSC_FIRST "R" shows Old, any other non-null value shows New, and null
                        ' leaves the cell empty.
                        If Not IsDBNull(dr1("VSC_FIRST")) Then
                            sbPat.AppendLine("<td>" & IIf(dr1("VSC_FIRST") = "R", "Old", "New") & "</td>")
                        Else
                            sbPat.AppendLine("<td></td>")
                        End If
                        sbPat.AppendLine("<td>" & dr1("Nationality") & "</td>")
                        If objSeting.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            sbPat.AppendLine("<td>" & dr1("vsn_token") & "</td>")
                        End If

                        sbPat.AppendLine("<td>" & dr1("VISIT") & "</td>")
                        Dim Status As String = ""

                        ' V and P both show Arrived, A shows Pre-Consult and C shows Consulted.
                        ' Each label carries a CSS class for its colour legend.
                        Select Case dr1("vsc_status")
                            Case "V", "P"
                                sbPat.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                            Case "A"
                                sbPat.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consult</div></td>")
                            Case "C"
                                sbPat.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div></td>")
                            Case Else
                                sbPat.AppendLine("<td></td>")
                        End Select
                        sbPat.AppendLine("<td></td>")
                        sbPat.AppendLine("<td style='text-align: center;'>" & dr1("count") & "</td>")
                        InstructionDetl = "data-visitno='" & dr1("vsc_slno") & "' "
                        InstructionDetl &= "data-ptno='" & dr1("PT_NO") & "' "
                        If Not IsDBNull(dr1("VSD_DATE")) Then
                            InstructionDetl &= "data-visitdate='" & dr1("VSD_DATE") & "' "
                        End If
                        If Not IsDBNull(dr1("VSC_STATUS")) Then
                            InstructionDetl &= "data-visitstatus='" & dr1("VSC_STATUS") & "'"
                        End If


                        InstructionDetl = ""
                        sbPat.AppendLine("</tr>")

                    Next
                    If rowCount = 0 Then
                        sbPat.AppendLine("<tr>")
                        sbPat.AppendLine("<td colspan='14' style='text-align:center'>No Patient Waiting for Visit !</td>")
                        sbPat.AppendLine("</tr>")
                    End If
                    sbPat.AppendLine("        </tbody></table>")
                    sbPat.AppendLine("    </div>")
                    sbPat.AppendLine(" </div>")

                    Response.Write(sbPat.ToString)


            End Select


        Catch ex As Exception
            Dim Log As New GenFunction

            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the patient card for one patient number: photo, id, proper-cased name, gender with
    ''' date of birth, age, mobile and a toolbar. The toolbar carries the visit number and date sent
    ''' in the request. When no patient matches, it returns without writing, so the response is
    ''' empty.
    ''' </summary>
    Private Sub EMR_LoadPatientInfo(ByVal sPatientNo As String)
        Dim objPatientBLL As New PatientBLL
        Dim objCommonSettingsBL As New SettingsBLL
        Dim objSeting As New HospitalSettingsDto
        Dim dtPat As New DataTable
        Dim sbPat As New StringBuilder
        Dim genObj As New GenFunction
        Dim sAge As String
        Dim Gend As String

        Try
            objSeting = objCommonSettingsBL.GetHospitalSettings()

            ' Only the first returned row is used for every field below.
            dtPat = objPatientBLL.GetPatientById(sPatientNo, "", "", "", "")
            If dtPat.Rows.Count = 0 Then
                Exit Sub
            End If


            ' sAge starts as Nothing, and VB compares Nothing as equal to "", so no comma is put
            ' before the first part. For example, 3 years, 0 months, 12 days gives "3 Years, 12
            ' Days". All zero leaves the age line empty.
            If dtPat.Rows(0)("PTN_YEARAGE") > 0 Then
                sAge = dtPat.Rows(0)("PTN_YEARAGE") & " Years"
            End If
            If dtPat.Rows(0)("PTN_MONTHAGE") > 0 Then
                If sAge <> "" Then sAge = sAge + ", "
                sAge = sAge & dtPat.Rows(0)("PTN_MONTHAGE") & " Months"
            End If
            If dtPat.Rows(0)("PTN_DAYAGE") > 0 Then
                If sAge <> "" Then sAge = sAge + ", "
                sAge = sAge & dtPat.Rows(0)("PTN_DAYAGE") & " Days"
            End If
            sbPat.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 20px;'>")
            sbPat.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")
            If Not IsDBNull(dtPat.Rows(0)("PatientPhoto")) Then
                ' The photo path joins WebImagePath, the PatientPhoto folder and the stored file
                ' name with backslashes. A null photo uses the placeholder.
                sbPat.AppendLine("src='" + objSeting.WebImagePath + "\PatientPhoto\" & dtPat.Rows(0)("PatientPhoto") & "'")
            Else
                sbPat.AppendLine("src='../Img/nophoto.png'")
            End If
            sbPat.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            sbPat.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & dtPat.Rows(0)("PT_NO") & "</div>")
            ' The title has its dots removed and gets ". " appended, then the whole text is
            ' proper-cased. For example, title "MR." and name "PATIENT NAME" become "Mr. Patient
            ' Name".
            sbPat.AppendLine("  <div id='lblPatName' style='font-weight: bold;color: rgb(11, 172, 248);'>" & StrConv(dtPat.Rows(0)("PTC_TITLE").ToString.Replace(".", "") + ". " & dtPat.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase) & " </div>")

            Gend = ""
            ' Codes M, F and T map to their labels. "O" and every other code, including unexpected
            ' ones, show Other.
            Select Case dtPat.Rows(0)("PTC_SEX")
                Case "M"
                    Gend = "Male"
                Case "F"
                    Gend = "Female"
                Case "T"
                    Gend = "Transgender"
                Case "O"
                    Gend = "Other"
                Case Else
                    Gend = "Other"
            End Select
            ' A date of birth, when present, follows the gender as dd/MM/yyyy.
            If Not IsDBNull(dtPat.Rows(0)("PTD_DOB")) Then
                sbPat.AppendLine(" <div id='lblPatDOB'>" & Gend + ", " & genObj.GetDateString(dtPat.Rows(0)("PTD_DOB"), "dd/MM/yyyy") & "</div>")
            Else
                sbPat.AppendLine(" <div id='lblPatDOB'>" & Gend & "</div>")
            End If
            sbPat.AppendLine(" <div id='lblPatAge'>" & sAge & "</div>")
            sbPat.AppendLine("<div id='lblPatContact' style=''>" & dtPat.Rows(0)("PTC_MOBILE").ToString & "</div>   ")
            sbPat.AppendLine(" </div>")
            ' Without a photo, the toolbar gets a 40px top margin to keep its vertical position.
            If Not IsDBNull(dtPat.Rows(0)("PatientPhoto")) Then
                sbPat.AppendLine("<div id='divPatientToolBar'>")
            Else
                sbPat.AppendLine("<div id='divPatientToolBar' style='margin-top:40px;vertical-align:bottom'>")

            End If
            sbPat.AppendLine(" <div style='float:right;'>")
            sbPat.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
            sbPat.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
            ' The visit number and date from the request are attribute-encoded and returned in
            ' hidden fields. This lets the toolbar actions know which visit the card belongs to.
            sbPat.AppendLine("<input type='hidden' id='hdnVisitNo' value='" + HttpUtility.HtmlAttributeEncode(Request("VisitSlno")) + "'/>")
            sbPat.AppendLine("<input type='hidden' id='hdnVisitDate' value='" + HttpUtility.HtmlAttributeEncode(Request("VisitDate")) + "'/>")
            sbPat.AppendLine(" </div>")

            sbPat.AppendLine("</div>")

            Response.Write(sbPat.ToString)
        Catch ex As Exception
            Dim Log As New GenFunction
            Log.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes two spans with the server's current date and time, using the invariant culture so the
    ''' names stay in English. The date reads as day number, full weekday, short month and year. The
    ''' time uses a 12-hour clock with an AM/PM marker.
    ''' </summary>
    Private Sub EMR_GetDateTime()
        Dim Json As String = ""
        Json = "<span id='spnServerDate' class='ServerDate'>" + Date.Today.ToString("dd dddd, MMM yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</span>"
        Json += "<span style='margin-left:15px;' id='spnServerTime' class='ServerTime'>" + Date.Now.ToString("hh:mm:ss tt ", System.Globalization.CultureInfo.InvariantCulture) + "</span> "
        Response.Write(Json)
    End Sub


End Class
