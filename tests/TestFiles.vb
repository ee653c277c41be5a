''' <summary>Scratch folders for the files that a test writes.</summary>
Public Module TestFiles
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "anngeo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
