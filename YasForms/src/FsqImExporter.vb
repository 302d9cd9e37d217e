' Moves firing sequences between memory and .fsq XML files through an open dialog and a save
' dialog, as the IFsqImExporter implementation. Import yields Nothing and Export returns quietly
' when the user cancels. SetHandler builds an ActualFiringSequenceHandler from the edit state,
' undo manager and half-firing applier plus this exporter, and keeps it for GetHandler.
Imports System.Windows.Forms
Imports FiringSequences

Public Class FsqImExporter
    Inherits System.ComponentModel.Component
    Implements FiringSequences.IFsqImExporter

#Region "Form Management"

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        ' Registering with the container lets the container dispose this component.
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents ofdfsq As System.Windows.Forms.OpenFileDialog
    Private WithEvents sfdfsq As System.Windows.Forms.SaveFileDialog

#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        ofdfsq = New System.Windows.Forms.OpenFileDialog
        sfdfsq = New System.Windows.Forms.SaveFileDialog

        ofdfsq.DefaultExt = "fsq"
        ofdfsq.Filter = "Firing sequences|*.fsq"
        ofdfsq.RestoreDirectory = True
        ofdfsq.Title = "Import a firing sequence"

        sfdfsq.DefaultExt = "fsq"
        sfdfsq.Filter = "Firing sequences|*.fsq"
        sfdfsq.RestoreDirectory = True
        sfdfsq.Title = "Export a firing sequence ..."

    End Sub

    Private Shared Function xmlFileReader(ByVal filePath As String) As System.Xml.XmlTextReader
        Dim xmlf_stream As New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
        Dim xmlr As New System.Xml.XmlTextReader(xmlf_stream)
        ' With no resolver, external resources such as DTDs referenced by the file are not
        ' fetched.
        xmlr.XmlResolver = Nothing
        Return xmlr
    End Function

    Private Shared Function xmlFileWriter(ByVal filePath As String) As System.Xml.XmlTextWriter
        ' Created once and shared by every writer; the False argument omits the byte order mark.
        Static UTF8WithoutBOM As New System.Text.UTF8Encoding(False) ' don't emit byte order mark (see MSDN)
        Dim xmlw As New System.Xml.XmlTextWriter(filePath, UTF8WithoutBOM)

        ' indent XML code so that it's readable:
        xmlw.Formatting = Xml.Formatting.Indented

        Return xmlw
    End Function

    Private Function importFiringSequence() As FiringSequence Implements IFsqImExporter.Import

        If ofdfsq.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            ' if user cancelled import request
            Return Nothing
        End If

        ' Read a firing sequence from the file
        Dim fs As New FiringSequence()
        Dim xmlr As Xml.XmlTextReader = xmlFileReader(ofdfsq.FileName)
        ' The reader is closed even when ReadXml throws; the exception still reaches the caller.
        Try
            fs.ReadXml(xmlr)
        Finally
            xmlr.Close()
        End Try
        Return fs

    End Function

    Private Sub exportFiringSequence(ByVal fsq As FiringSequence, ByVal filePath As String) Implements IFsqImExporter.Export

        ' Pre-fills the dialog with the caller's suggested path; the user's choice replaces it.
        sfdfsq.FileName = filePath
        If sfdfsq.ShowDialog() <> DialogResult.OK Then
            Return
        End If

        ' Output the firing sequence to the file:
        Dim xmlw As Xml.XmlWriter = xmlFileWriter(sfdfsq.FileName)
        fsq.WriteXml(xmlw)
        xmlw.Close()

    End Sub

    Public Function SetHandler(ByVal es As PNML.PNMLEditState, ByVal um As PNMLUtilities.IUndoManager, ByVal ah As PNML.PNMLHalfFiringApplier) As FiringSequenceHandler
        ' Each call replaces the previous handler; GetHandler returns Nothing until the first
        ' call.
        _afsq = New ActualFiringSequenceHandler(es, um, ah, Me)
        Return _afsq
    End Function

    Private _afsq As ActualFiringSequenceHandler

    Public ReadOnly Property GetHandler() As ActualFiringSequenceHandler
        Get
            Return _afsq
        End Get
    End Property
End Class
