Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Queries behind the feedback screens: the option look-up, the in-patient and out-patient
    ''' lists with feedback counts, and the feedback list by date range.
    ''' </summary>
    Public Class PatientFeedBackBLL
        ' sCriteria filters on PFC_OPTION.
        Public Function GetOptions(ByVal sCriteria As String) As DataTable
            ' sCriteria follows WHERE directly, so it must hold a whole condition; an empty string
            ' would leave WHERE followed straight by ORDER BY.
            Return GetDataTable("SELECT PFC_OPTION, PFOP_SLNO FROM FEEDBACKOPTION WHERE " & sCriteria & " ORDER BY PFC_OPTION")
        End Function

        ' In-patients with their feedback count for the admission; sCriteria begins with AND. The second value is empty and not read.
        Public Function GetInPatientListFrontDesk(ByVal sCriteria As String, ByVal sNotRead As String) As DataTable
            ' WHERE 1 = 1 lets an empty sCriteria return every admission and lets any number of
            ' AND clauses follow. The subquery counts the feedbacks for each admission, so an
            ' admission with none shows 0 instead of dropping out. The join with PATIENT drops
            ' admissions that have no patient row. The oldest admission comes first.
            Return GetDataTable("SELECT IPADMISS.PT_NO AS pt_no, PATIENT.PTC_PHOTO AS PatientPhoto, PATIENT.PTC_PTNAME AS PatientName," &
                " PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE, PATIENT.PTN_DAYAGE, PATIENT.PTC_SEX, IPADMISS.IP_NO," &
                " IPADMISS.IPC_BEDNO AS BedNo, IPADMISS.IPC_ROOMTYPE AS RoomType, DATE_FORMAT(IPADMISS.IPD_DATE, '%d/%m/%Y') AS AdmitDate," &
                " PATIENT.PTC_MOBILE, (SELECT COUNT(*) FROM PATIENTFEEDBACK WHERE PATIENTFEEDBACK.IP_NO = IPADMISS.IP_NO) AS ""count""" &
                " FROM IPADMISS JOIN PATIENT ON PATIENT.PT_NO = IPADMISS.PT_NO WHERE 1 = 1 " & sCriteria & " ORDER BY IPADMISS.IPD_DATE")
        End Function

        ' Out-patient visits with their feedback count for the visit; sCriteria begins with AND. The second value is empty and not read.
        Public Function GetOutPatientList(ByVal sCriteria As String, ByVal sNotRead As String) As DataTable
            ' Built like the in-patient list, but keyed on the visit serial, which is also what
            ' the count subquery matches. VISIT is only the time of day, such as 02:30 PM, so the
            ' raw VSD_DATE is returned as well. PTC_TITLE comes back under the alias sac_alias.
            Return GetDataTable("SELECT VISITDETL.PT_NO, PATIENT.PTC_PHOTO AS PATIENTPHOTO, PATIENT.PTC_TITLE AS sac_alias, PATIENT.PTC_PTNAME AS PATIENTNAME," &
                " PATIENT.PTN_YEARAGE, PATIENT.PTN_MONTHAGE AS MONTHAGE, PATIENT.PTN_DAYAGE AS DAYAGE, PATIENT.PTC_SEX, VISITDETL.VSC_FIRST," &
                " PATIENT.PTC_NATIONALITY AS Nationality, VISITDETL.VSN_TOKEN AS vsn_token, DATE_FORMAT(VISITDETL.VSD_DATE, '%h:%i %p') AS VISIT," &
                " VISITDETL.VSC_STATUS, VISITDETL.VSD_DATE, VISITDETL.VSC_SLNO AS vsc_slno," &
                " (SELECT COUNT(*) FROM PATIENTFEEDBACK WHERE PATIENTFEEDBACK.VSC_SLNO = VISITDETL.VSC_SLNO) AS ""count""" &
                " FROM VISITDETL JOIN PATIENT ON PATIENT.PT_NO = VISITDETL.PT_NO WHERE 1 = 1 " & sCriteria & " ORDER BY VISITDETL.VSD_DATE")
        End Function

        ' Feedbacks of type sType (O or I) dated from dFromDate to dToDate; sStatus "PendingAll" keeps those whose feedback
        ' or action is pending, and sPatientNo, when given, one patient's. sUserCode, sFlag and sMode narrow nothing.
        Public Function GetFeedBackList(ByVal sUserCode As String, ByVal dFromDate As Date, ByVal dToDate As Date, ByVal sType As String,
                                        ByVal sStatus As String, ByVal sPatientNo As String, ByVal sFlag As String, ByVal sMode As String) As DataTable
            ' Both joins are LEFT because a feedback points at either an admission or a visit.
            ' consultOrDischDate takes the visit date for type O and the discharge date otherwise,
            ' so it is null for an in-patient who has not been discharged.
            Dim sSql As String = "SELECT F.PT_NO AS fb_PtNo, P.PTC_PHOTO AS PATIENTPHOTO, P.PTC_TITLE AS fb_AliasName, P.PTC_PTNAME AS fb_PtName," &
                " P.PTN_YEARAGE AS YearAge, P.PTN_MONTHAGE AS MonthAge, P.PTN_DAYAGE AS DayAge, P.PTC_SEX AS Sex, F.PFC_TYPE AS fb_Type," &
                " F.IP_NO AS fb_IpNo, DATE_FORMAT(F.PFD_DATE, '%d/%m/%Y') AS fb_editDate," &
                " DATE_FORMAT(CASE F.PFC_TYPE WHEN 'O' THEN V.VSD_DATE ELSE I.IPD_DISC END, '%d/%m/%Y') AS consultOrDischDate," &
                " DATE_FORMAT(I.IPD_DATE, '%d/%m/%Y') AS fb_AdmnDate, DATE_FORMAT(I.IPD_DISC, '%d/%m/%Y') AS fb_DiscDate," &
                " F.PFC_PENDSTATUS AS fb_PendStatus, F.PFC_ACTIONSTATUS AS fb_ActionStatus, F.PFB_SLNO AS fb_pfbSlNo" &
                " FROM PATIENTFEEDBACK F JOIN PATIENT P ON P.PT_NO = F.PT_NO" &
                " LEFT JOIN IPADMISS I ON I.IP_NO = F.IP_NO LEFT JOIN VISITDETL V ON V.VSC_SLNO = F.VSC_SLNO" &
                " WHERE F.PFC_TYPE = @Type AND F.PFD_DATE >= @FromDate AND F.PFD_DATE < @ToDate"
            ' Any other sStatus adds no status filter. With PendingAll a row stays when either
            ' flag is open: pending Y with action Y stays, pending N with action N stays, pending
            ' N with action Y drops.
            If sStatus = "PendingAll" Then
                sSql &= " AND (F.PFC_PENDSTATUS = 'Y' OR F.PFC_ACTIONSTATUS = 'N')"
            End If
            ' The patient number is compared exactly, with no padding added here.
            If sPatientNo <> "" Then
                sSql &= " AND F.PT_NO = @PtNo"
            End If
            ' The upper bound is the day after dToDate and excludes itself, so the whole last day
            ' counts. For 1 March to 3 March the filter is PFD_DATE >= 1 March 00:00 and < 4 March
            ' 00:00, which includes 3 March at 23:00.
            Return GetDataTable(sSql & " ORDER BY F.PFB_SLNO", New MySqlParameter("@Type", sType), New MySqlParameter("@FromDate", dFromDate.Date),
                                New MySqlParameter("@ToDate", dToDate.Date.AddDays(1)), New MySqlParameter("@PtNo", sPatientNo))
        End Function
    End Class
End Namespace
