Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Reads patient assessments, with their patient and doctor, for the assessment pages.
    ''' </summary>
    Public Class PAssessmentBLL
        ' The assessments whose pending flag is sPending ("Y" pending, "N" completed), narrowed by the caller's criteria.
        Public Function GetPendingAssessment(ByVal sCriteria As String, ByVal sPending As String) As DataTable
            ' The LEFT JOIN keeps an assessment that has no doctor, with DOCTORNAME null. The
            ' inner join drops an assessment whose patient row is missing. Both dates come back as
            ' dd/mm/yyyy text.
            Dim sSql As String = "SELECT PATIENTASSESSMENT.PT_NO, PATIENT.PTC_PHOTO AS PatientPhoto, PATIENT.PTC_PTNAME AS PATIENTNAME," &
                " DATE_FORMAT(PATIENTASSESSMENT.PAD_ASMTDATE, '%d/%m/%Y') AS AssessmentDate," &
                " DATE_FORMAT(PATIENTASSESSMENT.PAD_EXPADMDATE, '%d/%m/%Y') AS EXP_ADMISSIONDATE," &
                " PATIENTASSESSMENT.PAC_ASSMENTNO, PATIENTASSESSMENT.PAN_CODE, PATIENTASSESSMENT.IP_NO, DOCTOR.DOC_NAME AS DOCTORNAME," &
                " PATIENT.PTC_MOBILE, PATIENTASSESSMENT.PAC_REASON AS AssessmentReason, PATIENTASSESSMENT.PAC_FINALASSESSMENT" &
                " FROM PATIENTASSESSMENT JOIN PATIENT ON PATIENT.PT_NO = PATIENTASSESSMENT.PT_NO" &
                " LEFT JOIN DOCTOR ON DOCTOR.DO_CODE = PATIENTASSESSMENT.DO_CODE" &
                " WHERE PATIENTASSESSMENT.PAC_ASSESSMENTPENDING = @Pending"
            ' Empty criteria leave only the pending filter. Any other criteria are joined with
            ' AND, so the text must not begin with AND itself.
            If sCriteria <> "" Then
                sSql &= " AND " & sCriteria
            End If
            ' Only the flag travels as a parameter, and the rows come back in PAN_CODE order.
            Return GetDataTable(sSql & " ORDER BY PATIENTASSESSMENT.PAN_CODE", New MySqlParameter("@Pending", sPending))
        End Function
    End Class
End Namespace
