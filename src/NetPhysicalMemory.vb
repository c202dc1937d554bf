''' <summary>
''' Declares a module with no members, so it adds no behaviour of its own.
''' </summary>
Module NetPhysicalMemory
End Module
