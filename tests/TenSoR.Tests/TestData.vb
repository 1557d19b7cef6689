Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Folders for a test: a copy of the shipped tender database and a sibling Audit folder.</summary>
Friend Module TestData
    Friend Function NewTenderFolders() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "tensor-" & Guid.NewGuid.ToString("N"))
        Dim tenders As String = Path.Combine(root, "Tenders")
        Directory.CreateDirectory(tenders)
        Directory.CreateDirectory(Path.Combine(root, "Audit"))
        Directory.CreateDirectory(Path.Combine(root, "Jobs"))
        Dim shipped As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "data", "Tenders", "ContTenders.mde")
        File.Copy(shipped, Path.Combine(tenders, "ContTenders.mde"))
        Return root
    End Function
End Module
