Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Has no members of its own beyond those inherited from Object.
    ''' </summary>
    Public Class InvestigationBLL
    End Class
End Namespace
