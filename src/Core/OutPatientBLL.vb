Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Declares no members, so it adds nothing to what Object offers.
    ''' </summary>
    Public Class OutPatientBLL
    End Class
End Namespace
