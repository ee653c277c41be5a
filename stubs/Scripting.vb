' Stand-in for the Windows Scripting Runtime's FileSystemObject (COM), with the members that src
' calls; CreateObject("Scripting.FileSystemObject") finds it by its ProgId.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Scripting
    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Function GetParentFolderName(ByVal Path As String) As String
            Dim parent As String = IO.Path.GetDirectoryName(Path.TrimEnd("\"c, "/"c))
            Return If(parent, "")
        End Function

        Public Function GetFileName(ByVal Path As String) As String
            Return IO.Path.GetFileName(Path.TrimEnd("\"c, "/"c))
        End Function

        Public Function GetExtensionName(ByVal Path As String) As String
            Return IO.Path.GetExtension(Path).TrimStart("."c)
        End Function

        Public Function FileExists(ByVal FileSpec As String) As Boolean
            Return File.Exists(Local(FileSpec))
        End Function

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return Directory.Exists(Local(FolderSpec))
        End Function

        Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
            File.Delete(Local(FileSpec))
        End Sub

        ''' <summary>A Windows path as this machine's file system names it.</summary>
        Private Shared Function Local(ByVal path As String) As String
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function
    End Class
End Namespace
