' Saves the net of a selection to a file chosen in a save dialog. The output is either a Visio VDX
' document built from an installed template or an image rendered by PNMLImaging at the current
' Scale. Save picks the route from the chosen extension and the dialog's filter index.
' saveCurrentViewAsImage opens the file and resolves the image format, then saveCurrentNetAsImage
' renders EMF, EPS or a bitmap format. Failures are shown in message boxes and reported to the
' caller as False.
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.IO

Public Class PNMLImageExporter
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

#Region "Fields, Properties, Constants"
    Private WithEvents sfdExport As System.Windows.Forms.SaveFileDialog

    Private _scale As Single = 1.0

#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        sfdExport = New SaveFileDialog()

        sfdExport.Filter = "Windows bitmap (*.bmp)|*.bmp|Enhanced Metafile (*.emf)|*.emf|Encapsulated PostScript (color) (*.eps)|*.eps|Encapsulated PostScript  (b/w) (*.eps)|*.eps|GIF image (*.gif)|*.gif|JPEG image (*.jpeg,*.jpg)|*.jpeg;*.jpg|PNG image (*.png)|*.png|TIFF image (*.tiff,*.tif)|*.tiff;*.tif|Visio 2002 document (*.vdx)|*.vdx|Visio 2003 document (*.vdx)|*.vdx"
        sfdExport.FilterIndex = 7
        sfdExport.Title = "Export current view as image ..."
    End Sub

    Public Property Scale() As Single
        Get
            Return _scale
        End Get
        Set(ByVal value As Single)
            _scale = value
        End Set
    End Property

    ''' <summary>
    ''' The caption of the save dialog.
    ''' </summary>
    Public Property Title() As String
        Get
            Return sfdExport.Title
        End Get
        Set(ByVal value As String)
            sfdExport.Title = value
        End Set
    End Property

    Public Function Save(ByVal sel As PNML.IPNMLSelectionRO, ByVal asUmlAd As Boolean) As Boolean

        ' Suggests the document's own file name without its extension; the dialog appends the
        ' extension of the chosen filter.
        sfdExport.FileName = Path.GetFileNameWithoutExtension(sel.Net.Document.FilePath)
        If sfdExport.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        Dim fl As String = sfdExport.FileName
        Dim ext As String = Path.GetExtension(fl)
        If ext = ".vdx" Then
            ' Filter entries count from 1, and entry 9 is the 2002 VDX type. Index 9 therefore
            ' picks the 2002 template, while index 10, or any other index with a typed .vdx name,
            ' picks 2003.
            Return saveAsVDX(sel, fl, sfdExport.FilterIndex <> 9)
        Else
            ' Only entry 4, the b/w EPS type, turns colour off. Entry 3 writes colour EPS, and
            ' useColor has no effect on other formats.
            Return saveCurrentViewAsImage(sel, fl, sfdExport.FilterIndex <> 4, asUmlAd)
        End If

    End Function 'saveCurrentNet

    Private Const visio2002TemplateRelPathName As String = "PNML2VDX\2002.vdx"
    Private Const visio2003TemplateRelPathName As String = "PNML2VDX\2003.vdx"

    ''' <summary>
    ''' Looks for the template under the installation first. When that lookup returns an empty
    ''' string, it looks one directory up. An empty final result is treated by saveAsVDX as a
    ''' missing template.
    ''' </summary>
    Private Shared Function visioTemplateFullPathName(ByVal use2003 As Boolean) As String
        Dim templatepathname As String
        If use2003 Then
            templatepathname = visio2003TemplateRelPathName
        Else
            templatepathname = visio2002TemplateRelPathName
        End If
        Dim fullPath As String = PNMLUtilities.Installation.FullPathToInstalledFile(templatepathname)
        If fullPath <> "" Then
            Return fullPath
        End If
        Return PNMLUtilities.Installation.FullPathToInstalledFile("..\" & templatepathname)
    End Function

    Private Function saveAsVDX(ByVal sel As PNML.IPNMLSelectionRO, ByVal fileName As String, ByVal use2003 As Boolean) As Boolean
        Try
            Dim templatefullpathname As String = visioTemplateFullPathName(use2003)
            If templatefullpathname = "" Then
                MessageBox.Show("Installation problem: cannot find or open the template Visio document.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            Dim vdxxer As New PNML2VDX.VDXExporter(templatefullpathname)
            If vdxxer Is Nothing Then
                MessageBox.Show("Installation problem: invalid template Visio document, '" & templatefullpathname & "'", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            vdxxer.Load(sel.Net.Document)
            vdxxer.Export(fileName)
        Catch vdxxeEx As PNML2VDX.PNML2VDXException
            MessageBox.Show(vdxxeEx.Message, "Cannot export this document to Visio VDX format", MessageBoxButtons.OK)
            Return False
        End Try

        Return True

    End Function

    Private Function saveCurrentViewAsImage(ByVal sel As PNML.IPNMLSelectionRO, ByVal filename As String, ByVal useColor As Boolean, ByVal asUmlAd As Boolean) As Boolean
        Try
            ' First, we fetch a handle to the file we will write to:
            Dim outFile As FileStream
            Try
                ' FileMode.Create truncates an existing file or creates a new one.
                outFile = New FileStream(filename, FileMode.Create)
            Catch
                MessageBox.Show("Cannot write to file " + filename, "Error saving image", MessageBoxButtons.OK)
                Return False
            End Try

            ' Second, we determine the image format to be used:
            Dim imgFmt As ImageFormat = PNMLImaging.Utilities.ImageFormat(Path.GetExtension(filename))
            If imgFmt Is Nothing Then
                ' Closes the stream before giving up on an unknown extension.
                outFile.Close()
                MessageBox.Show("Could not determine image format to use, not saving the image.", "Error saving image:")
                Return False
            End If

            ' Third, we write the image:
            If Not saveCurrentNetAsImage(sel, outFile, imgFmt, useColor, asUmlAd) Then
                ' The rendering method has already shown its own message and closed the stream.
                Return False
            End If
        Catch
            ' Catches any exception not handled in the steps above, including ones from the EMF
            ' and EPS branches.
            MessageBox.Show("Cannot save image " + filename, "Error saving image", MessageBoxButtons.OK)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' GDI+ has no EMF encoder, so Image.Save cannot write the metafile as EMF. Instead the
    ''' metafile is drawn into a new Metafile recorded into a memory stream, with the screen's
    ''' device context as reference, and those bytes are copied to the output.
    ''' </summary>
    Private Shared Sub writeMetafile(ByVal mf As Metafile, ByVal output As Stream)
        Dim buf As New MemoryStream()
        Dim refDC As System.IntPtr

        Dim refGraphics As Graphics = Nothing
        Try
            ' A Graphics for window handle zero stands for the screen; its device context is the
            ' reference device for the new metafile.
            refGraphics = Graphics.FromHwnd(IntPtr.Zero)
            refDC = refGraphics.GetHdc()

            Dim mf2 As Metafile = Nothing
            Dim gr As Graphics = Nothing
            Try
                mf2 = New Metafile(buf, refDC)

                gr = Graphics.FromImage(mf2)
                gr.DrawImage(mf, 0, 0)
            Finally
                ' The recording is completed once the Graphics and metafile are disposed, which is
                ' why buf is copied only after these Finally blocks.
                gr.Dispose()
                mf2.Dispose()
            End Try
        Finally
            refGraphics.ReleaseHdc(refDC)
            refGraphics.Dispose()
        End Try

        buf.Position = 0
        buf.WriteTo(output)
    End Sub

    Private Function saveCurrentNetAsImage(ByVal sel As PNML.IPNMLSelectionRO, ByVal output As Stream, ByVal imgFmt As ImageFormat, ByVal useColor As Boolean, ByVal asUmlAd As Boolean) As Boolean

        ' Is compares references, so these branches rely on the format lookup returning these
        ' exact shared instances.
        If imgFmt Is ImageFormat.Emf Then
            Try
                Using mf As Metafile = PNMLImaging.Imager.MetaFileWithNet(sel.Net, asUmlAd, Scale)
                    writeMetafile(mf, output)
                End Using
                output.Close()
            Catch ex As Exception
                MessageBox.Show("export failed: " + ex.Message, "Exporting to EMF ...")
                Return False
            End Try
        ElseIf imgFmt Is PNMLImaging.Utilities.Eps Then
            Try
                Using bm As Bitmap = PNMLImaging.Imager.BitmapWithNet(sel.Net, asUmlAd, Scale)
                    ' The bitmap is rendered at Scale and then converted to EPS, in colour or
                    ' black and white.
                    NBmEps.BitmapExporter.ToEPS(bm, output, useColor)
                End Using
            Catch beEx As NBmEps.BitmapExporterException
                ' Only exporter exceptions are reported here; the Finally still closes the stream
                ' for any exception.
                MessageBox.Show("export failed: " + beEx.Message, "Exporting to Encapsulated PostScript ...")
                Return False
            Finally
                output.Close()
            End Try
        Else ' either BMP, GIF, ICO, JPEG, PNG, TIFF (or others, eventually)
            Try
                Using bm As Bitmap = PNMLImaging.Imager.BitmapWithNet(sel.Net, asUmlAd, Scale)
                    ' GDI+ encodes the bitmap in the resolved format, for example PNG for a .png
                    ' name.
                    bm.Save(output, imgFmt)
                End Using
            Catch ex As Exception
                MessageBox.Show("export failed: " + ex.Message, "Exporting to " + imgFmt.ToString())
                Return False
            Finally
                output.Close()
            End Try
        End If

        Return True

    End Function

End Class
