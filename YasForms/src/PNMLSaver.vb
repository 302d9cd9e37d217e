' Writes a selection's document as PNML to the document's own FilePath. Save either writes
' straight away or first asks for a file name with a save dialog. Before writing, it puts the
' chosen name on the document and restores the previous name if writing fails. saveAsPNML chooses
' between ExportAsPossiblyMultiple and Export by AllowExportAsMultipleNets, shows any error in a
' message box and returns False instead of throwing.
Imports PNMLIO.PNMLIO
Imports System.IO

''' <summary>
''' Petri net saver.
''' </summary>
''' <remarks>
''' </remarks>
Public Class PNMLSaver
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.sfdPnml = New System.Windows.Forms.SaveFileDialog
        '
        'sfdPnml
        '
        Me.sfdPnml.DefaultExt = "pnml"
        Me.sfdPnml.Filter = "PNML files|*.pnml|All files|*.*"
        Me.sfdPnml.Title = "Save As ..."

    End Sub
#End Region

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    Private WithEvents sfdPnml As SaveFileDialog

    Private _allowExportAsMultipleNets As Boolean = True
    ''' <summary>
    ''' Defaults to True, so each Save shows the dialog unless a caller turns this off.
    ''' </summary>
    Private _alwaysAskFilename As Boolean = True

    Public Property AllowExportAsMultipleNets() As Boolean
        Get
            Return _allowExportAsMultipleNets
        End Get
        Set(ByVal Value As Boolean)
            _allowExportAsMultipleNets = Value
        End Set
    End Property
    Public Property AlwaysAskFilename() As Boolean
        Get
            Return _alwaysAskFilename
        End Get
        Set(ByVal Value As Boolean)
            _alwaysAskFilename = Value
        End Set
    End Property


    ''' <summary>
    ''' Saves the document as PNML.
    ''' </summary>
    Private Function saveAsPNML(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Dim doc As PNML.PNMLDocument = sel.Net.Document
        Try
            If AllowExportAsMultipleNets Then
                ' Both branches write to doc.FilePath, so the caller must set FilePath before
                ' calling.
                ExportAsPossiblyMultiple(sel.Net.Document, XmlFileWriter(doc.FilePath), Nothing)
            Else
                Export(doc, XmlFileWriter(doc.FilePath), Nothing)
            End If
            Return True
        Catch ex As System.Exception
            MessageBox.Show("Failed to write PNML document: " + ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Save the document to PNML.
    ''' </summary>
    ''' <remarks>
    ''' Returns whether the file was saved.
    ''' </remarks>
    Public Function Save(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        ' The dialog is skipped only when asking is off, the path is non-empty and that file
        ' exists; an unsaved document or a deleted file still leads to the dialog.
        If Not AlwaysAskFilename AndAlso _
           sel.Net.Document.FilePath <> "" AndAlso File.Exists(sel.Net.Document.FilePath) Then
            Return saveAsPNML(sel)
        End If

        ' Prefills the dialog with the current path, which is empty for a document never saved.
        sfdPnml.FileName = sel.Net.Document.FilePath


        If sfdPnml.ShowDialog() <> DialogResult.OK Then
            Return False
        End If

        Dim oldFilename As String = sel.Net.Document.FilePath
        ' Set before saving because saveAsPNML writes to FilePath; both failure paths put the old
        ' name back.
        sel.Net.Document.FilePath = sfdPnml.FileName
        Try
            If saveAsPNML(sel) Then
                Return True
            Else
                sel.Net.Document.FilePath = oldFilename
                Return False
            End If
        Catch ex As System.Exception
            sel.Net.Document.FilePath = oldFilename
            Throw ex
        End Try
    End Function


End Class
