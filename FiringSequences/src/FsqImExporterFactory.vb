Namespace FiringSequences
''''''''''''''''''''''''''''
Public Delegate Function FsqImExporterProvider() As IFsqImExporter
''''''''''''''''''''''''''''
End Namespace
