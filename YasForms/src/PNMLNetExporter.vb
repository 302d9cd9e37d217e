Imports System.IO
Imports PNMLIO.PNMLIO

Public Class PNMLNetExporter
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.sfdExport = New System.Windows.Forms.SaveFileDialog
        '
        'sfdExport
        '
        Me.sfdExport.Filter = "CPN Tools (*.cpn)|*.cpn|LoLA (*.lola)|*.lola"
        Me.sfdExport.Title = "Export to non-Velvonix Petri net format ..."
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

    Private WithEvents sfdExport As SaveFileDialog

    Private _scale As Single = 1

    ''' <summary>
    ''' If scale > 1, images are scaled up.
    ''' If scale < 1, images are scaled down.
    ''' </summary>
    Public Property Scale() As Single
        Get
            Return _scale
        End Get
        Set(ByVal Value As Single)
            _scale = Value
        End Set
    End Property

    ''' <summary>
    ''' The caption of the save dialog.
    ''' </summary>
    Public Property Title() As String
        Get
            Return sfdExport.Title
        End Get
        Set(ByVal Value As String)
            sfdExport.Title = Value
        End Set
    End Property


    ''' <summary>
    ''' Exports the document to a non-PNML Petri net format.
    ''' </summary>
    Public Function Save(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        ' The dialog proposes the document's file name without its extension. An empty path
        ' gives an empty name.
        sfdExport.FileName = System.IO.Path.GetFileNameWithoutExtension(sel.Net.Document.FilePath)

        If sfdExport.ShowDialog() <> DialogResult.OK Then
            Return False
        End If
        Dim fileName As String = sfdExport.FileName        ' Replaces previous filename

        ' Only the ".cpn" and ".lola" extensions are exported. The match is exact, including case;
        ' any other extension ends in the error message.
        Select Case IO.Path.GetExtension(fileName)
            Case ".lola"
                ' Errors from creating or writing the file are shown to the user, not thrown.
                Try
                    ' Create overwrites an existing file or creates a new one.
                    PNML2Lola.IO.ExportToLola(sel.Net.Document, New StreamWriter(New FileStream(fileName, FileMode.Create)))
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Failed to export to LoLA format:")
                End Try

            Case ".cpn"
                ' The net goes to the stylesheet as PNML text; its output bytes are written as they come.
                Try
                    Dim xmlsrc As New System.Text.StringBuilder()
                    PNMLIO.PNMLIO.Export(sel.Net.Document, XmlStringWriter(xmlsrc))
                    Dim cpn As BinaryReader = New PNMLUtilities.Xslt2AnyFilter("XSLT\pnml2cpn.xslt").Xml2Any(XmlStringReader(xmlsrc.ToString(), True))
                    File.WriteAllBytes(fileName, cpn.ReadBytes(CInt(cpn.BaseStream.Length)))
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Failed to export to CPN Tools format:")
                End Try

            Case Else
                MessageBox.Show("Don't know which file format to export to.", "Error:")
        End Select
        ' Every path returns False, so the result does not report whether the export was
        ' written.
        Return False
    End Function


End Class
