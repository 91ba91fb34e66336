Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Declares no members; it provides only what Object does.
    ''' </summary>
    Public Class ReferenceBLL
    End Class
End Namespace
