' Small helpers for Windows Forms and assembly metadata.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System

Namespace Objects
Public Class EForm
    Public Shared Function isValid_Form(frm As Form) As Boolean
        Return Not frm Is Nothing AndAlso Not frm.IsDisposed
    End Function
    Public Shared Function get_guid_from_ObjectType(objType As Type) As String
        ' Reads the first GuidAttribute of the type's assembly. It throws if the assembly has
        ' none.
        Dim g As System.Guid = New System.Guid(DirectCast(objType.Assembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)(0), System.Runtime.InteropServices.GuidAttribute).Value)
        Return g.ToString
    End Function
End Class
End Namespace
