''' <summary>
''' Matches a process against a name fragment without regard to case. Equals casts x to a Process
''' and y to a string, and returns true when the fragment occurs anywhere in the process name, or
''' false when x is Nothing. An empty fragment matches every process. GetHashCode returns the
''' object's own hash. The shared hasProcessesLikeName applies the same containment test to an array
''' and returns true if at least one process matches.
''' </summary>
Public Class ProcessLikeIgnoreCaseComparer
    Implements IEqualityComparer(Of Object)


    Public Overloads Function Equals(ByVal x As Object, ByVal y As Object) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of Object).Equals

        If x Is Nothing Then
            Return False
        End If

        Return CType(x, System.Diagnostics.Process).ProcessName.ToLower.IndexOf(CStr(y).ToLower) >= 0

    End Function

    Public Overloads Function GetHashCode(ByVal obj As Object) As Integer Implements System.Collections.Generic.IEqualityComparer(Of Object).GetHashCode
        Return obj.GetHashCode
    End Function

    Public Shared Function hasProcessesLikeName(ByVal Processes() As Diagnostics.Process, ByVal pName As String) As Boolean
        Dim list = (From p As Process In Processes
             Where p.ProcessName.ToLower.IndexOf(pName.ToLower) >= 0
             Select p).ToList

        If list IsNot Nothing AndAlso list.Count > 0 Then
            Return True
        End If

        Return False
    End Function
End Class
