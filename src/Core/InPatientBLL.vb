Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Declares no members; an instance carries only what Object gives it.
    ''' </summary>
    Public Class InPatientBLL
    End Class
End Namespace
