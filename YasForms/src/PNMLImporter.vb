' Opens a net document from a named file or one picked in an open dialog, choosing the reader from
' the extension. BPMN files go through a lazily built shared translator, PNML files are read
' directly, and any other file is read as a LoLA net. Open loops and offers a retry with a fresh
' dialog when reading fails. openOnce turns every failure into Nothing rather than an exception.
Imports System.Windows.Forms

Public Class PNMLImporter
    Inherits System.ComponentModel.Component

#Region "Form Management"

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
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

#End Region

#Region "Fields, Properties"
    Private WithEvents ofdPnml As System.Windows.Forms.OpenFileDialog
#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ofdPnml = New System.Windows.Forms.OpenFileDialog
        ' 
        ' ofdPnml
        ' 
        Me.ofdPnml.Filter = "Ixdavel IP BPMN (*.bpmn)|*.bpmn|LoLA nets (*.lola)|*.lola|All files|*.*"
        Me.ofdPnml.FilterIndex = 1
    End Sub

#Region "BPMN Translation"
    Private Shared _translator As PNMLUtilities.IXMLFilter

    Private Shared ReadOnly Property bpmn2pnmlTranslator() As PNMLUtilities.IXMLFilter
        Get
            ' Built on first use. If construction throws, the warning is shown and the field stays
            ' Nothing, so every later access tries again and warns again.
            If _translator Is Nothing Then
                Try
                    _translator = New BPMN2PNML.Translator()
                Catch ex As Exception
                    MessageBox.Show("Warning: due to an installation problem, BPMN import will not be available.", "Installation error", MessageBoxButtons.OK)
                    _translator = Nothing
                End Try
            End If
            Return _translator
        End Get
    End Property

    Private Shared ReadOnly Property canImportBPMN() As Boolean
        Get
            Return bpmn2pnmlTranslator IsNot Nothing
        End Get
    End Property
#End Region

#Region "Importing PNML"
    Public Function Open(ByVal filename As String, ByVal alwaysAskFilename As Boolean, ByVal retryOnFailure As Boolean) As PNML.PNMLDocument
        Dim attemptedDoc As PNML.PNMLDocument

        Do
            ' The existence check uses the name the dialog last held, not the filename argument,
            ' and a non-empty argument pre-fills the dialog.
            If alwaysAskFilename OrElse Not IO.File.Exists(ofdPnml.FileName) Then
                If filename <> "" Then
                    ofdPnml.FileName = filename
                End If
                If ofdPnml.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    Return Nothing
                End If
                filename = ofdPnml.FileName
            End If
            attemptedDoc = openOnce(filename)
            ' The loop ends when a document was read or retries are not wanted; in the latter case
            ' Nothing is returned.
            If attemptedDoc IsNot Nothing Or Not retryOnFailure Then
                Exit Do
            End If
            Dim Answer As Windows.Forms.DialogResult = MessageBox.Show("The document could not be read.  Perhaps it is not readable, has invalid contents, or is in an unsupported format.", "Opening " + filename + "...", MessageBoxButtons.RetryCancel)
            If Answer = Windows.Forms.DialogResult.Cancel Then
                Return Nothing
            End If
            ' From now on each attempt goes through the dialog, pre-filled with the name that
            ' failed.
            alwaysAskFilename = True
        Loop

        Return attemptedDoc
    End Function

    Private Function openOnce(ByVal filename As String) As PNML.PNMLDocument
        If filename = "" OrElse Not IO.File.Exists(filename) Then
            Return Nothing
        End If

        Try
            Dim result As PNML.PNMLDocument
            ' Lower-casing lets ".PNML" match like ".pnml".
            Select Case IO.Path.GetExtension(filename).ToLower()
                Case ".bpmn", ".bpm"
                    If canImportBPMN Then
                        Using xmlImporter As System.Xml.XmlTextReader = PNMLIO.PNMLIO.XmlFileReader(filename, True)
                            result = PNMLIO.PNMLIO.Import(bpmn2pnmlTranslator.Translate(xmlImporter), Nothing)
                        End Using
                    Else
                        ' Jumps past the Return to the final Return Nothing when no translator
                        ' could be built.
                        GoTo ExitPoint
                    End If
                Case ".pnml", ".epnml"
                    Dim xmlImporter As System.Xml.XmlTextReader = PNMLIO.PNMLIO.XmlFileReader(filename, True)
                    Dim res As PNML.PNMLDocument = PNMLIO.PNMLIO.Import(xmlImporter, Nothing)
                    ' Only this branch records the source path on the document.
                    res.FilePath = filename
                    result = res
                Case Else
                    Dim rdr As New System.IO.StreamReader(filename)
                    ' Every extension not listed above, such as ".lola" or ".txt", is parsed as
                    ' LoLA; parse failures are caught below.
                    result = PNML2Lola.IO.ImportLola(rdr)
            End Select
            Return result
ExitPoint:
        Catch ex As Exception
        End Try

        ' Reached on any exception or when BPMN is unavailable.
        Return Nothing
    End Function
#End Region


End Class
