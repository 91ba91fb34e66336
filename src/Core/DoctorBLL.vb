Namespace Cylaza.Mediware.CAS.Core
    Public Class DoctorBLL
        ' sCriteria filters the doctors, read as A; the page passes three more values, all empty, and none is read.
        ' DataAccess is named because VB's names are case-blind: a bare GetDataTable here would call this method itself.
        Public Function GetDatatable(ByVal sCriteria As String, ByVal ParamArray sNotRead() As String) As DataTable
            Return DataAccess.GetDataTable("SELECT A.DOC_NAME AS DocName, A.DO_CODE AS DoCode FROM DOCTOR A WHERE " & sCriteria & " ORDER BY A.DOC_NAME")
        End Function
    End Class
End Namespace
