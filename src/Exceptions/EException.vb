' Base exception that holds a problem text, causes and suggested solutions, and builds Message
' from them as the problem, the source type, then optional CAUSES and SOLUTIONS sections. Derived
' classes fill these through the chainable Load overloads, which return the same instance.
Namespace Exceptions
Public Class EException
    Inherits Exception
    Private Problem As String = String.Empty
    Private Causes As String() = New String() {}
    Private Solutions As String() = New String() {}
    Protected Property NumberedDisplay As Boolean = True
    Protected Property TabbedDisplay As Boolean = True
    Public Sub New()
        MyBase.New()
        ' Source is the runtime type name, so a derived exception shows its own class on the
        ' SOURCE line.
        Source = Me.GetType.FullName
    End Sub
    Public Sub New(ByVal MSG As String)
        Me.New()
        Load(MSG)
    End Sub
    Public Sub New(ByVal MSG As Exception)
        Me.New(MSG.Message)
        Causes = {MSG.StackTrace}
    End Sub

    Public Sub New(ByVal MSG As String, ByVal ex As Exception)
        Me.new(MSG)
        ' With no inner exception, Causes stays empty and Message has no CAUSES section.
        If ex IsNot Nothing Then Causes = {ex.Message, ex.StackTrace}
    End Sub

    Public Function Load(ByVal MSG As String) As EException
        Problem = MSG
        Return Me
    End Function

    Public Function Load(ByVal MSG As String, ByVal solutions As String(), ByVal ParamArray causes As String()) As EException
        Me.Load(MSG)
        If solutions IsNot Nothing Then Me.Solutions = solutions
        ' A null array keeps the earlier value, but a call that passes no causes sends an empty
        ' ParamArray, which clears them.
        If causes IsNot Nothing Then Me.Causes = causes
        Return Me
    End Function

    Public Function Load(ByVal MSG As String, ByVal solutions As String(), ByVal numberedDisplay As Boolean, ByVal tabbedDisplay As Boolean, ByVal ParamArray causes As String()) As EException
        Me.Load(MSG, solutions, causes)
        Me.TabbedDisplay = tabbedDisplay
        Me.NumberedDisplay = numberedDisplay
        Return Me

    End Function

    Public Overrides ReadOnly Property Message As String
        Get
            Message = String.Format("{1}{0}{0}SOURCE: {2}{0}", vbNewLine, Problem, Source)
            If Causes IsNot Nothing AndAlso Causes.Count > 0 Then
                ' The separator, the tab or empty prefix from PadFront and the numbering flag are
                ' handed to ArraySolver to lay out each list.
                Message &= String.Format("{0}CAUSES: {0}{1}{0}", vbNewLine, NetSetUp.Utilities.ArraySolver.convert_to_string(Causes.ToList, vbNewLine, PadFront, NumberedDisplay))
            End If
            If Solutions IsNot Nothing AndAlso Solutions.Count > 0 Then
                Message &= String.Format("{0}SOLUTIONS: {0}{1}{0}", vbNewLine, NetSetUp.Utilities.ArraySolver.convert_to_string(Solutions.ToList, vbNewLine, PadFront, NumberedDisplay))
            End If
        End Get
    End Property

    Private ReadOnly Property PadFront As String
        Get
            If TabbedDisplay Then Return vbTab
            Return String.Empty
        End Get
    End Property
End Class
End Namespace
