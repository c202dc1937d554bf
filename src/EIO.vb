''' <summary>
''' Shared, stateless helpers that probe fixed Windows folders, split file names, empty a directory,
''' tell files from folders by extension and read an assembly file's GUID attribute. Most of them
''' catch errors and return Nothing, False or an empty string instead of throwing.
''' </summary>
Friend Class EIO


    Public Shared Function isThereWow64Folder() As Boolean
        Return My.Computer.FileSystem.DirectoryExists("C:\Windows\SysWOW64")
    End Function


    Public Shared Function getProgramFileFolder() As String
        ' The x86 folder exists on 64-bit Windows; the fallback path is returned without checking
        ' that it exists.
        If My.Computer.FileSystem.DirectoryExists("C:\Program Files (x86)") Then Return "C:\Program Files (x86)"
        Return "C:\Program Files"
    End Function

    ''' <summary>
    ''' This should only work on files and not Directories
    ''' </summary>
    Public Shared Function getFileNameWithoutExtension(ByVal __FileName As String) As String
        ' Cuts the extension's length off the end of the name: for "report.final.txt" the name has
        ' 16 characters and ".txt" has 4, so the first 12 give "report.final".
        Return Strings.Left(New IO.FileInfo(__FileName).Name, Strings.Len(New IO.FileInfo(__FileName).Name) - Strings.Len(New IO.FileInfo(__FileName).Extension))
    End Function

    Public Shared Function getFileName(ByVal uri As System.Uri) As String

        Try
            ' AbsolutePath keeps escapes such as %20, so the returned name is still URL-encoded;
            ' any error yields Nothing.
            Return My.Computer.FileSystem.GetName(uri.AbsolutePath)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function getFileName(ByVal URL As String) As String
        Try
            Return My.Computer.FileSystem.GetName(URL)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function DeleteAndRecreateDirectory(ByVal DirectoryPath As String) As Boolean
        Try
            If My.Computer.FileSystem.DirectoryExists(DirectoryPath) Then My.Computer.FileSystem.DeleteDirectory(DirectoryPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(DirectoryPath)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Checks to see if the string is a File or a Directory
    ''' </summary>
    Public Shared Function isThis_a_file(ByVal __FileName As String) As Boolean
        ' VB compares Nothing as an empty string, so a name without an extension and a path that
        ' raises an error both count as not a file.
        Return (GetFileExtension(__FileName) <> Nothing)
    End Function


    Public Shared Function GetFileExtension(ByVal __FileName As String) As String
        Try
            Return My.Computer.FileSystem.GetFileInfo(__FileName).Extension
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function get_GUID_From_File(ByVal FilePath As String) As String
        Try
            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.Load(IO.File.ReadAllBytes(FilePath))
            ' Any failure, including an assembly with no Guid attribute where index 0 fails, goes
            ' to the catch and returns an empty string.
            Dim guid As String = DirectCast(assembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), True)(0), System.Runtime.InteropServices.GuidAttribute).Value
            ' Loaded from its bytes, so the file itself is not kept open or locked.
            assembly = Nothing
            Return guid
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


End Class
