Namespace Cylaza.Mediware.CAS.Core
    Public Class HouseKeepingBLL
        ' sModule names the module that asks (PF: patient feedback) and sDepartment is empty there; neither narrows the list.
        ' sCriteria is appended as given and begins with AND.
        Public Function GetEmployee(ByVal sModule As String, ByVal sDepartment As String, ByVal sCriteria As String) As DataTable
            Return GetDataTable("SELECT EMPMASTER.EMC_NAME AS EMPNAME, EMPMASTER.EM_CODE AS EMPCODE FROM EMPMASTER WHERE 1 = 1 " & sCriteria & " ORDER BY EMPMASTER.EMC_NAME")
        End Function
    End Class
End Namespace
