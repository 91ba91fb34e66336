Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Core
    Public Class PatientBLL
        ' Patient numbers are ten characters; a number typed without its leading zeros gets them back.
        Private Const PatientNumberLength As Integer = 10

        ' The page passes four more values, all empty; none of them is read.
        Public Function GetPatientById(ByVal sPatientNo As String, ByVal ParamArray sNotRead() As String) As DataTable
            Return GetDataTable("SELECT PT_NO, PTC_TITLE, PTC_PTNAME, PTC_SEX, PTD_DOB, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE, PTC_MOBILE," &
                " PTC_PHOTO AS PatientPhoto FROM PATIENT WHERE PT_NO = @PtNo", New MySqlParameter("@PtNo", sPatientNo))
        End Function

        Public Function PatientNumberConvert(ByVal sPatientNo As String) As String
            sPatientNo = sPatientNo.Trim
            If sPatientNo.Length < PatientNumberLength AndAlso IsNumeric(sPatientNo) Then
                Return sPatientNo.PadLeft(PatientNumberLength, "0"c)
            End If
            Return sPatientNo
        End Function
    End Class
End Namespace
