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
            Return File.Exists(FileSpec)
        End Function

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return Directory.Exists(FolderSpec)
        End Function

        Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
            File.Delete(FileSpec)
        End Sub
    End Class
End Namespace
