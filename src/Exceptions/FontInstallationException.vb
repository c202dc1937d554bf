' Defines the exception for a failed font install; the second overload also passes a caught
' exception to the base constructor.
Namespace Exceptions
Public Class FontInstallationException
    Inherits EException

    Public Sub New()
        MyBase.New("Fonts Could not be installed ")
    End Sub

    Public Sub New(ByVal ex As Exception)
        MyBase.New("Font File Could not be installed ", ex)
    End Sub

End Class
End Namespace
