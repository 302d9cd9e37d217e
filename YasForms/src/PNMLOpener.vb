Imports System.Xml
Imports System.IO
Imports PNMLIO.PNMLIO

Public Class PNMLOpener
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ofdPnml = New System.Windows.Forms.OpenFileDialog
        '
        'ofdPnml
        '
        Me.ofdPnml.DefaultExt = "pnml"
        Me.ofdPnml.Filter = "PNML files (*.pnml)|*.pnml|All files|*.*"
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

    Private WithEvents ofdPnml As OpenFileDialog


    ''' <summary>
    ''' Returns the document once it is read. Returns Nothing if the user cancels a dialog, or
    ''' if a read fails while retryOnFailure is False.
    ''' </summary>
    Public Function Open(ByVal filename As String, _
                         ByVal alwaysAskFilename As Boolean, _
                         ByVal retryOnFailure As Boolean) As PNML.PNMLDocument
        While True
            ' The dialog is shown when asked for, or when the given name is empty or the file
            ' does not exist.
            If alwaysAskFilename OrElse filename = "" OrElse File.Exists(filename) = False Then
                If ofdPnml.ShowDialog() <> DialogResult.OK Then
                    Return Nothing
                End If
                filename = ofdPnml.FileName
            End If

            ' the document is opened as expected
            Dim doc As PNML.PNMLDocument = openOnce(filename)
            ' A document read successfully is returned, and so is a failed read when no retry
            ' is wanted.
            If (doc Is Nothing = False) Or retryOnFailure = False Then
                Return doc
            End If

            ' we have to decide whether to try again
            Select Case MessageBox.Show("The document could not be read.  Perhaps it is not readable or has invalid contents.", _
                                    "Opening " & filename & "...", _
                                    MessageBoxButtons.RetryCancel)
                Case DialogResult.Cancel
                    Return Nothing
            End Select
            ' else
            alwaysAskFilename = True

        End While
    End Function
    ''' <summary>
    ''' Document wordt ‘gewoon’ geopend; geen problemen verwacht.
    ''' </summary>
    Private Function openOnce(ByVal filename As String) As PNML.PNMLDocument
        ' Nothing is returned for a missing file, for Import returning Nothing, or for any
        ' exception while reading.
        If filename = "" OrElse File.Exists(filename) = False Then
            Return Nothing
        End If
        Dim r As XmlTextReader = Nothing
        Try
            r = XmlFileReader(filename, True)
            Dim doc As PNML.PNMLDocument = Import(r, Nothing)
            If doc Is Nothing = False Then
                ' We associate a document with a file path, so the user can save
                ' the document by only clicking "save", and so the document's
                ' name can be used as an Xml-file.
                doc.FilePath = filename
            End If
            Return doc
        Catch ex As System.Exception
            ' Failed to load the document.
        Finally
            If Not r Is Nothing Then
                r.Close()
            End If
        End Try
        Return Nothing
    End Function

End Class
