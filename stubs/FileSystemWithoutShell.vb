' Stand-in for Windows' shell file operations, built only where the build is not on Windows.
' With a UIOption, Visual Basic's runtime hands CopyFile and DeleteFile to the shell, which Mono
' lacks. This FileSystem shadows My.Computer.FileSystem with the members that the program calls,
' and each hands the work on to the runtime's own FileIO.FileSystem, without the shell's dialogs.
Namespace My

    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As New FileSystemWithoutShell(MyBase.FileSystem.SpecialDirectories)
    End Class

    Friend Class FileSystemWithoutShell

        Public ReadOnly SpecialDirectories As MyServices.SpecialDirectoriesProxy

        Public Sub New(ByVal Directories As MyServices.SpecialDirectoriesProxy)
            SpecialDirectories = Directories
        End Sub

        ''' <summary>The shell would ask before it replaced a file; here the copy replaces it.</summary>
        Public Sub CopyFile(ByVal sourceFileName As String, ByVal destinationFileName As String, ByVal showUI As FileIO.UIOption)
            FileIO.FileSystem.CopyFile(sourceFileName, destinationFileName, True)
        End Sub

        Public Sub DeleteFile(ByVal file As String, ByVal showUI As FileIO.UIOption, ByVal recycle As FileIO.RecycleOption)
            FileIO.FileSystem.DeleteFile(file)
        End Sub

        Public Sub DeleteDirectory(ByVal directory As String, ByVal onDirectoryNotEmpty As FileIO.DeleteDirectoryOption)
            FileIO.FileSystem.DeleteDirectory(directory, onDirectoryNotEmpty)
        End Sub
    End Class
End Namespace
