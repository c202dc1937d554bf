Imports System.IO

<Assembly: System.Runtime.InteropServices.Guid("5b0a2c6e-3f41-4d7a-9c1e-7d2f8a6b4e10")>

''' <summary>
''' Writes its own path to ran.txt in the user's home folder, so a test sees that the installer
''' started it, and from where.
''' </summary>
Module PackageApp
    Sub Main()
        File.WriteAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "ran.txt"), Reflection.Assembly.GetEntryAssembly.Location)
    End Sub
End Module
