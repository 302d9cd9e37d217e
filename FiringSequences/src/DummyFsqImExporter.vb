' Implements the import and export strategy without doing any work: Import returns a newly
' constructed FiringSequence with no half firings, and Export writes nothing to the given path.
Imports PNML
Namespace FiringSequences
''''''''''''''''''''''''''''
''' DummyFsqImExporter
''''
Public Class DummyFsqImExporter : Implements IFsqImExporter
    ''''''''''''''''''''''''
    Private Function implementsFsqImExporter_Import() As FiringSequence Implements IFsqImExporter.Import
        Return New FiringSequence()
    End Function
    ''''''''''''''''''''''''
    Private Sub implementsFsqImExporter_Export(ByVal fsq As FiringSequence, ByVal filePath As String) Implements IFsqImExporter.Export
    End Sub
End Class
''''''''''''''''''''''''''''
End Namespace
