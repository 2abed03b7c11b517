Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The pages' shared helpers; the quick view creates one and calls nothing on it.
    ''' </summary>
    Public Class GenFunction
    End Class
End Namespace
