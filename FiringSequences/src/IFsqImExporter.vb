' Strategy for reading a FiringSequence and for writing one to a file path.
Namespace FiringSequences
''''''''''''''''''''''''''''
''' <strategy />
Public Interface IFsqImExporter
    Function Import() As FiringSequence
    Sub Export(ByVal fsq As FiringSequence, ByVal filePath As String)
End Interface
''''''''''''''''''''''''''''
End Namespace
