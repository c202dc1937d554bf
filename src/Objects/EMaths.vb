Namespace Objects
Public NotInheritable Class EMaths

    ''' <summary>
    ''' A byte count in the largest unit it reaches, with at most two decimals, e.g. 51200 gives
    ''' "50Kb" and 3198156 gives "3.05Mb".
    ''' </summary>
    Public Shared Function getReadableByteValue(ByVal bytes As Long) As String
        Dim units As String() = {"b", "Kb", "Mb", "Gb", "Tb"}
        Dim value As Double = bytes
        Dim unit As Integer = 0

        While Math.Abs(value) >= 1024 AndAlso unit < units.Length - 1
            value /= 1024
            unit += 1
        End While

        Return String.Format("{0}{1}", Math.Round(value, 2), units(unit))
    End Function
End Class
End Namespace
