' Defines the exception for a digital certificate that failed to install; the path overload
' instead reports the certificate as not found and puts the path on its own line.
Namespace Exceptions
Public Class DigitalCertificateInstallationException
    Inherits EException

    Public Sub New()
        MyBase.new("The provided digital certificate was not installed.")

    End Sub

    Public Sub New(ByVal pCertfile As String)
        MyBase.New(String.Concat("The provided digital certificate was not found. ", Environment.NewLine, pCertfile))
    End Sub


End Class
End Namespace
