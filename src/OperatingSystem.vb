''' <summary>
''' Wraps Windows services, processes, OS version detection and X509 certificate stores behind
''' shared functions. Service control runs isServiceAvailable, then a single Stop or Start call,
''' then a once-a-second poll of getServiceStatus. Each read in that poll builds a fresh
''' ServiceController, so the status is read anew every time. Certificate functions start from a
''' certificate file path: the file is loaded, and its Subject is used to find a matching
''' certificate in the chosen store. Presence, validity, add and the path-based delete all build on
''' that lookup, and stores default to the current user's Root store.
''' </summary>
Class OperatingSystem

#Region "ENUMS"
    Public Enum MicrosoftOS As Integer
        WINDOWS_XP
        WINDOWS_VISTA
        WINDOWS_7
        WINDOWS_8
        WINDOWS_8_1
        UNKNOWN
    End Enum
#End Region

#Region "VARIABLES"

#End Region

#Region "CONSTRUCTOR / DESTRUCTOR"

#End Region

#Region "CLASS METHODS"

    ''' <summary>
    ''' Any failure to read the status, such as a service that does not exist, is reported as
    ''' Stopped. stopService and startService rely on this, so a vanished service ends their polling
    ''' loops. The controller is disposed in Finally whichever way the Try exits.
    ''' </summary>
    Private Shared Function getServiceStatus(ByVal serviceName As String) As ServiceProcess.ServiceControllerStatus
        Dim aService As ServiceProcess.ServiceController = New ServiceProcess.ServiceController(serviceName)

        Try
            Return aService.Status
        Catch ex As Exception
            Return ServiceProcess.ServiceControllerStatus.Stopped
        Finally
            aService.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Maps the major and minor version numbers to the enum. Any major 5 gives WINDOWS_XP, and 6.0
    ''' to 6.3 give Vista through 8.1. Anything else, for example major 10, gives UNKNOWN.
    ''' </summary>
    Public Shared Function getOSType() As MicrosoftOS
        Dim os As System.Version = Environment.OSVersion.Version

        If os.Major = 5 Then
            Return MicrosoftOS.WINDOWS_XP
        ElseIf os.Major = 6 And os.Minor = 0 Then
            Return MicrosoftOS.WINDOWS_VISTA
        ElseIf os.Major = 6 And os.Minor = 1 Then
            Return MicrosoftOS.WINDOWS_7
        ElseIf os.Major = 6 And os.Minor = 2 Then
            Return MicrosoftOS.WINDOWS_8
        ElseIf os.Major = 6 And os.Minor = 3 Then
            Return MicrosoftOS.WINDOWS_8_1
        Else
            Return MicrosoftOS.UNKNOWN
        End If

    End Function
#End Region

#Region "CLASS FUNCTIONS"

    ''' <summary>
    ''' GetProcessesByName matches process names without the .exe extension, so the argument first
    ''' goes through EIO.getFileNameWithoutExtension. The result is True when at least one process
    ''' with that name exists.
    ''' </summary>
    Public Shared Function isProcessRunning(ByVal ProcessNameWithEXE As String) As Boolean
        Return System.Diagnostics.Process.GetProcessesByName(EIO.getFileNameWithoutExtension(ProcessNameWithEXE)).Length > 0
    End Function

    ''' <summary>
    ''' Returns True both when matching processes were killed and when none were running. Any
    ''' exception from the lookup or from a Kill call gives False, and processes killed before that
    ''' point stay killed. The kill list comes from a second lookup, made after the running check.
    ''' </summary>
    Public Shared Function KillProcess(ByVal ProcessNameWithEXE As String) As Boolean
        Try

            If isProcessRunning(ProcessNameWithEXE) Then
                Dim ProcessesToKill As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(EIO.getFileNameWithoutExtension(ProcessNameWithEXE))

                For Each Process As System.Diagnostics.Process In ProcessesToKill
                    Process.Kill()
                Next
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Constructing a ServiceController does not check the name, but reading Status does and throws
    ''' for an unknown service. So the Status read inside the log message is what decides the
    ''' result, and a failure while logging also gives False.
    ''' </summary>
    Public Shared Function isServiceAvailable(ByVal serviceName As String) As Boolean
        Try
            Dim aService As ServiceProcess.ServiceController = New ServiceProcess.ServiceController(serviceName)
            Modules.basMain.MyLogFile.Log(String.Format("{0}, aService.Status.ToString(): {1}", serviceName, aService.Status.ToString))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the service is unknown or Stop throws. Stop is only requested if the
    ''' service is not already Stopped. The loop then polls once a second with no timeout. Because a
    ''' failed status read counts as Stopped, a service that disappears also ends the loop with
    ''' True.
    ''' </summary>
    Public Shared Function stopService(ByVal serviceName As String) As Boolean
        If Not isServiceAvailable(serviceName) Then
            Return False
        End If

        Dim aService As ServiceProcess.ServiceController = New ServiceProcess.ServiceController(serviceName)
        If Not getServiceStatus(serviceName) = ServiceProcess.ServiceControllerStatus.Stopped Then
            Try
                aService.Stop()
            Catch ex As Exception
                Return False
            End Try
        End If

        While Not getServiceStatus(serviceName) = ServiceProcess.ServiceControllerStatus.Stopped
            Threading.Thread.Sleep(1000)
        End While

        Return True
    End Function

    ''' <summary>
    ''' There is no timeout: this polls once a second until the status reads Running. A service that
    ''' stops again, or a status read that fails, reads as Stopped and gives False.
    ''' </summary>
    Public Shared Function startService(ByVal serviceName As String) As Boolean
        If Not isServiceAvailable(serviceName) Then
            Return False
        End If

        Dim aService As ServiceProcess.ServiceController = New ServiceProcess.ServiceController(serviceName)
        ' An already Running service skips Start, and since the loop below is then skipped too, it
        ' returns True at once.
        If Not getServiceStatus(serviceName) = ServiceProcess.ServiceControllerStatus.Running Then
            Try
                aService.Start()
            Catch ex As Exception
                Return False
            End Try
        End If

        While Not getServiceStatus(serviceName) = ServiceProcess.ServiceControllerStatus.Running
            Threading.Thread.Sleep(1000)
            If getServiceStatus(serviceName) = ServiceProcess.ServiceControllerStatus.Stopped Then Return False
        End While

        Return True
    End Function

    Public Shared Function isThis64BitOS() As Boolean
        Return EIO.isThereWow64Folder()
    End Function

    ''' <summary>
    ''' The path is wrapped in a StringBuilder to pick the overload that loads the file and searches
    ''' the store by its Subject. The String overload with the same parameters would treat the path
    ''' as a subject name. Presence therefore means any stored certificate with the same subject,
    ''' not necessarily the same certificate.
    ''' </summary>
    Public Shared Function isCertificatePresentOn(ByVal certificateFullPath As String,
                                                  Optional ByVal certificateStoreLocation As Security.Cryptography.X509Certificates.StoreLocation = Security.Cryptography.X509Certificates.StoreLocation.CurrentUser,
                                                  Optional ByVal certificateStore As Security.Cryptography.X509Certificates.StoreName = Security.Cryptography.X509Certificates.StoreName.Root) As Boolean
        Try
            Return Not fetchCertificateOn(New System.Text.StringBuilder(certificateFullPath), certificateStoreLocation, certificateStore) Is Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Valid means present in the store and the file's certificate, not the stored copy, expires
    ''' after the current local time. The expiration string is parsed back by CDate with the current
    ''' culture, and any exception, including a parse failure, gives False.
    ''' </summary>
    Public Shared Function isCertificateValid(ByVal certificateFullPath As String,
                                              Optional ByVal certificateStoreLocation As Security.Cryptography.X509Certificates.StoreLocation = Security.Cryptography.X509Certificates.StoreLocation.CurrentUser,
                                              Optional ByVal certificateStore As Security.Cryptography.X509Certificates.StoreName = Security.Cryptography.X509Certificates.StoreName.Root) As Boolean
        Try
            If isCertificatePresentOn(certificateFullPath, certificateStoreLocation, certificateStore) Then
                Dim findCertificate As Security.Cryptography.X509Certificates.X509Certificate2 = New Security.Cryptography.X509Certificates.X509Certificate2(certificateFullPath)

                If Date.Compare(CDate(findCertificate.GetExpirationDateString()), Now()) > 0 Then
                    Return True
                End If

            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True without touching the store when isCertificateValid already holds. Otherwise it
    ''' adds the file's certificate. A missing file gives False, and exceptions are logged and give
    ''' False.
    ''' </summary>
    Public Shared Function addCertificateOn(ByVal certificateFullPath As String,
                                            Optional ByVal certificateStoreLocation As Security.Cryptography.X509Certificates.StoreLocation = Security.Cryptography.X509Certificates.StoreLocation.CurrentUser,
                                            Optional ByVal certificateStore As Security.Cryptography.X509Certificates.StoreName = Security.Cryptography.X509Certificates.StoreName.Root) As Boolean
        Try
            If Not isCertificateValid(certificateFullPath, certificateStoreLocation, certificateStore) Then
                Dim store As Security.Cryptography.X509Certificates.X509Store = New Security.Cryptography.X509Certificates.X509Store(certificateStore, certificateStoreLocation)

                store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)

                If IO.File.Exists(certificateFullPath) Then

                    If getOSType() = MicrosoftOS.WINDOWS_XP Then
                        store.Add(New System.Security.Cryptography.X509Certificates.X509Certificate2(certificateFullPath))
                    Else
                        store.Add(New System.Security.Cryptography.X509Certificates.X509Certificate2(certificateFullPath))
                    End If
                Else
                    Return False
                End If

                store.Close()

            End If
            Return True

        Catch ex As Exception
            Modules.basMain.MyLogFile.Log(New Exceptions.EException("Exception under clsOperatingSystem addCertificateOn", ex))
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Finds the store's certificate by the subject of the certificate file, then removes that one
    ''' certificate. True is returned both after a removal and when no match exists. False only
    ''' comes from an exception, which is swallowed.
    ''' </summary>
    Public Shared Function deleteCertificateOn(ByVal certificateFullPath As System.Text.StringBuilder,
                                               Optional ByVal certificateStoreLocation As Security.Cryptography.X509Certificates.StoreLocation = Security.Cryptography.X509Certificates.StoreLocation.CurrentUser,
                                               Optional ByVal certificateStore As Security.Cryptography.X509Certificates.StoreName = Security.Cryptography.X509Certificates.StoreName.Root) As Boolean
        Try
            Dim X509Certificate2 As Security.Cryptography.X509Certificates.X509Certificate2 = fetchCertificateOn(certificateFullPath, certificateStoreLocation, certificateStore)

            If Not X509Certificate2 Is Nothing Then
                Dim store As Security.Cryptography.X509Certificates.X509Store = New Security.Cryptography.X509Certificates.X509Store(certificateStore, certificateStoreLocation)

                store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
                store.Remove(X509Certificate2)
                store.Close()

                Return True
            Else
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Works like the path-based overload, but the argument is compared directly against
    ''' certificate subjects, ignoring case. It must therefore be a full subject string such as
    ''' CN=Example.
    ''' </summary>
    Public Shared Function deleteCertificateOn(ByVal certificateName As String,
                                               Optional ByVal certificateStoreLocation As Security.Cryptography.X509Certificates.StoreLocation = Security.Cryptography.X509Certificates.StoreLocation.CurrentUser,
                                               Optional ByVal certificateStore As Security.Cryptography.X509Certificates.StoreName = Security.Cryptography.X509Certificates.StoreName.Root) As Boolean
        Try
            Dim X509Certificate2 As Security.Cryptography.X509Certificates.X509Certificate2 = fetchCertificateOn(certificateName, certificateStoreLocation, certificateStore)

            If Not X509Certificate2 Is Nothing Then
                Dim store As Security.Cryptography.X509Certificates.X509Store = New Security.Cryptography.X509Certificates.X509Store(certificateStore, certificateStoreLocation)

                store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
                store.Remove(X509Certificate2)
                store.Close()

                Return True
            Else
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Loads a certificate straight from a file, giving Nothing when the file is absent or cannot
    ''' be loaded.
    ''' </summary>
    Public Shared Function fetchCertificateOn(ByVal certificateFullPath As String) As System.Security.Cryptography.X509Certificates.X509Certificate2
        Try

            If IO.File.Exists(certificateFullPath) Then
                Return New System.Security.Cryptography.X509Certificates.X509Certificate2(certificateFullPath)
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the file's certificate only to read its Subject. It then returns the store's
    ''' certificate with that subject, or Nothing when either the file or the store entry is
    ''' missing.
    ''' </summary>
    Public Shared Function fetchCertificateOn(ByVal CertificateFullPath As System.Text.StringBuilder,
                                              ByVal certificateStoreLocation As System.Security.Cryptography.X509Certificates.StoreLocation,
                                              ByVal certificateStore As System.Security.Cryptography.X509Certificates.StoreName) As System.Security.Cryptography.X509Certificates.X509Certificate2
        Try
            Dim X509Certificate2 As System.Security.Cryptography.X509Certificates.X509Certificate2 = fetchCertificateOn(CertificateFullPath.ToString)

            If X509Certificate2 Is Nothing Then
                Return X509Certificate2
            Else
                Return fetchCertificateOn(X509Certificate2.Subject, certificateStoreLocation, certificateStore)
            End If
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the store read-only and returns the first certificate whose Subject equals the name
    ''' ignoring case; for example, name CN=Test matches subject cn=test. Every non-matching subject
    ''' is logged along the way. Exceptions are logged and give Nothing.
    ''' </summary>
    Public Shared Function fetchCertificateOn(ByVal CertificateName As String,
                                              ByVal certificateStoreLocation As System.Security.Cryptography.X509Certificates.StoreLocation,
                                              ByVal certificateStore As System.Security.Cryptography.X509Certificates.StoreName) As System.Security.Cryptography.X509Certificates.X509Certificate2
        Try
            Dim store As System.Security.Cryptography.X509Certificates.X509Store = New System.Security.Cryptography.X509Certificates.X509Store(certificateStore, certificateStoreLocation)

            store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)

            For Each x509Certificate2 As System.Security.Cryptography.X509Certificates.X509Certificate2 In store.Certificates
                If x509Certificate2.Subject.ToLower = CertificateName.ToLower Then
                    store.Close()
                    Return x509Certificate2
                Else
                    Modules.basMain.MyLogFile.Log(String.Format("{0} isNOT {1}", x509Certificate2.Subject.ToLower, CertificateName.ToLower))
                End If
            Next

            store.Close()
        Catch ex As Exception
            Modules.basMain.MyLogFile.Log(New Exceptions.EException(ex))
        End Try

        Return Nothing
    End Function

#End Region

End Class
