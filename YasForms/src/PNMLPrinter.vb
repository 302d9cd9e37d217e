Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports PNMLImaging
Imports System.ComponentModel


''' <summary>
''' Prints the nets of a document through print, preview and page setup dialogs. All three
''' dialogs share the single PrintDocument prDoc.
''' </summary>
Public Class PNMLPrinter
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PNMLPrinter))
        Me.prDialog = New System.Windows.Forms.PrintDialog
        Me.prPreviewDialog = New System.Windows.Forms.PrintPreviewDialog
        Me.psDialog = New System.Windows.Forms.PageSetupDialog
        Me.prDoc = New System.Drawing.Printing.PrintDocument
        '
        'prDialog
        '
        Me.prDialog.AllowSelection = True
        Me.prDialog.AllowSomePages = True
        Me.prDialog.Document = Me.prDoc
        '
        'prPreviewDialog
        '
        Me.prPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.prPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.prPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        Me.prPreviewDialog.Document = Me.prDoc
        Me.prPreviewDialog.Enabled = True
        Me.prPreviewDialog.Icon = CType(resources.GetObject("prPreviewDialog.Icon"), System.Drawing.Icon)
        Me.prPreviewDialog.Location = New System.Drawing.Point(109, 17)
        Me.prPreviewDialog.MinimumSize = New System.Drawing.Size(375, 250)
        Me.prPreviewDialog.Name = "prPreviewDialog"
        Me.prPreviewDialog.TransparencyKey = System.Drawing.Color.Empty
        Me.prPreviewDialog.Visible = False
        '
        'psDialog
        '
        Me.psDialog.Document = Me.prDoc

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


    Private WithEvents prDoc As PrintDocument

    Private WithEvents prPreviewDialog As PrintPreviewDialog
    Private WithEvents prDialog As PrintDialog
    Private WithEvents psDialog As PageSetupDialog

    ''' <summary>
    ''' The canvas is Shared by all printers. Both painters draw on it, so printNet assigns the
    ''' page Graphics to it before every net.
    ''' </summary>
    Private Shared canvas As New GdiPlusCanvas

#Region " Options for printing "
    Private _useUmlAd As Boolean = False

    ''' <summary>
    ''' Create printouts as UML AD.
    ''' </summary>
    ''' <remarks>
    ''' If false, the print is a Petri net.
    ''' </remarks>
    Public Property AsUmlActivityDiagram() As Boolean
        Get
            Return _useUmlAd
        End Get
        Set(ByVal Value As Boolean)
            _useUmlAd = Value
        End Set
    End Property



    Private _fitPaperToDiagram As Boolean = False

    ''' <summary>
    ''' Fit the paper the diagram.
    ''' </summary>
    ''' <remarks>
    ''' If false, the diagram is shrunk to fit on the paper, 
    ''' which is not configurable.
    ''' </remarks>
    Public Property FitPaperToDiagram() As Boolean
        Get
            Return _fitPaperToDiagram
        End Get
        Set(ByVal Value As Boolean)
            _fitPaperToDiagram = Value
        End Set
    End Property

#End Region


#Region " Painting routines "
    ''' <summary>
    ''' Starts as an empty document so that selection is never Nothing before the first Print,
    ''' Preview or PageSetup call.
    ''' </summary>
    Private selection As PNML.IPNMLSelectionRO = New PNML.PNMLSelection(New PNML.PNMLDocument)

#Region " Determine which net to print next "
    ''' <summary>
    ''' Enumerator of the nets to be printed.
    ''' </summary>
    ''' <remarks>
    ''' While printing, call MoveNext() before calling Current.
    ''' Nothing (null) if there is no enumeration yet.
    ''' </remarks>
    Private prNetsToPrintEnumerator As PNML.Collections.IPNMLNetEnumerator = Nothing

    Private prPageNumber As Integer = 0

    ''' <summary>
    ''' Setup the query for pages to print.
    ''' </summary>
    ''' <remarks>
    ''' Sets routines up for prDoc_PrintPage() to do its job.
    ''' These routines are namely prDoc_BeginPrint() and 
    ''' prDoc_EndPrint().
    ''' </remarks>
    Private Sub determinePagesToPrint()
        ' Determine which nets to print.
        Dim nets As PNML.Collections.IPNMLNetsCountableRO = selection.Net.Document.AllNets
        ' A fresh enumerator starts before the first net. prDoc_BeginPrint calls MoveNext once
        ' so that prDoc_PrintPage can read Current.
        prNetsToPrintEnumerator = selection.Net.Document.AllNets.GetEnumerator
        ' the following was prDoc.DefaultPageSettings...
        ' but these settings are passed to PreviewDialog

        prDoc.PrinterSettings.MinimumPage = 1
        ' There is one page per net, so 3 nets give a range of 1 to 3, which is all pages by
        ' default.
        prDoc.PrinterSettings.MaximumPage = nets.Count
        prDoc.PrinterSettings.FromPage = prDoc.PrinterSettings.MinimumPage
        prDoc.PrinterSettings.ToPage = prDoc.PrinterSettings.MaximumPage


    End Sub
#End Region


    Public Sub Preview(ByVal sel As PNML.IPNMLSelectionRO)
        selection = sel
        If printerSettingsFoundValid = False Then
            MessageBox.Show("No printer is set ... cannot continue.")
            Return
        End If

        Try
            prPreviewDialog.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Print(ByVal sel As PNML.IPNMLSelectionRO)
        selection = sel

        ' This is called before the dialog so that it offers the range 1 to the net count.
        ' BeginPrint calls it again for the actual job.
        determinePagesToPrint()
        If prDialog.ShowDialog() <> DialogResult.OK Then
            Return
        End If
        ' Printing is retried until it succeeds or the user chooses Cancel.
        While True
            Try
                prDialog.Document.Print()
            Catch
                If MessageBox.Show("Error .", "Warning", MessageBoxButtons.RetryCancel) = DialogResult.Cancel Then
                    Exit While
                End If
                Continue While
            End Try
            Exit While
        End While
    End Sub


    Private Sub prDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) _
    Handles prDoc.QueryPageSettings
        If FitPaperToDiagram = False Then Return

        ' QueryPageSettings fires before each PrintPage, so Current is the net about to be
        ' printed and the paper is sized to it; a selection is printed as its own document.
        Dim net As PNML.PNMLNet
        If prDoc.PrinterSettings.PrintRange = PrintRange.Selection Then
            net = selection.AsDocument
        Else
            net = prNetsToPrintEnumerator.Current
        End If
        Dim size As Size = net.ContentAsSelection.BoundingBox.Size
        ' paper has a minimum...
        size = New Size(Math.Max(size.Width, 1), Math.Max(size.Height, 1))

        ' Each side is at least 1, so a net with a 0-width box still gets a valid paper size,
        ' for example 0x40 becomes 1x40.
        e.PageSettings.PaperSize = New _
            PaperSize(size.Width & "x" & size.Height & " pixels", size.Width, size.Height)
    End Sub

    Private Sub prDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
    Handles prDoc.PrintPage
        ' A selection is printed as one page. HasMorePages stays False.
        If prDoc.PrinterSettings.PrintRange = PrintRange.Selection Then
            printNet(selection.AsDocument, e)
            Return
        End If
        ' The following code makes possible to print some pages of the document
        If prNetsToPrintEnumerator Is Nothing Then Return
        ' prPageNumber is the 1-based index of the current net. It counts every net, including
        ' those outside the range.
        prPageNumber = prPageNumber + 1

        ' A ToPage of 0 or less means no upper limit. With FromPage 2 and ToPage 3, only nets
        ' 2 and 3 are drawn.
        If prDoc.PrinterSettings.FromPage <= prPageNumber AndAlso _
           (prDoc.PrinterSettings.ToPage <= 0 OrElse prDoc.PrinterSettings.ToPage >= prPageNumber) Then
            printNet(prNetsToPrintEnumerator.Current, e)
        End If
        ' There are more pages as long as ToPage is not reached and another net remains.
        e.HasMorePages = (prDoc.PrinterSettings.ToPage <= 0 OrElse prDoc.PrinterSettings.ToPage > prPageNumber) _
            AndAlso prNetsToPrintEnumerator.MoveNext()
    End Sub

    ''' <summary>
    ''' Print a particular net.
    ''' </summary>
    Private Sub printNet(ByVal net As PNML.PNMLNet, _
                          ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        If net.IsEmpty Then Return

        ' The origin moves to the margin corner before scaling, so the margin offset itself is
        ' not scaled.
        e.Graphics.TranslateTransform(e.MarginBounds.Left, e.MarginBounds.Top)

        Dim box As Rectangle = net.ContentAsSelection.BoundingBox
        ' drawing must have >0 size to be able to determine scale
        Dim size As Size = New Size(Math.Max(box.Width, 1), Math.Max(box.Height, 1))

        ' The drawing is only shrunk, never enlarged. For example, margins of 650x900 and a
        ' box of 1300x600 give min(0.5, 1.5) = 0.5.
        Dim scale As Single = Math.Min(e.MarginBounds.Width / size.Width, _
                                       e.MarginBounds.Height / size.Height)
        If scale < 1 Then
            ' scale the drawing
            e.Graphics.ScaleTransform(scale, scale)
        End If

        ' This is applied after scaling, so the box's top-left corner lands exactly on the
        ' margin corner.
        e.Graphics.TranslateTransform(-box.Left, -box.Top)

        Dim p As visitEPNMLAndDraw
        If AsUmlActivityDiagram Then
            p = umlAdPainter
        Else
            p = petrinetPainter
        End If
        canvas.Graphics = e.Graphics
        p.visitNet(net)
    End Sub
    Private ReadOnly Property petrinetPainter() As visitEPNMLAndDrawPetrinet
        Get
            ' The painter is created on first use and then reused by this printer instance.
            Static p As New visitEPNMLAndDrawPetrinet(canvas)
            Return p
        End Get
    End Property
    Private ReadOnly Property umlAdPainter() As visitEPNMLAndDrawUMLActivityDiagram
        Get
            Static p As New visitEPNMLAndDrawUMLActivityDiagram(canvas)
            Return p
        End Get
    End Property


#End Region


    Private Sub prDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) _
    Handles prDoc.BeginPrint

        ' The enumeration is reset for every print job, including each preview rendering; a chosen
        ' page range is kept.
        Dim fromPage As Integer = prDoc.PrinterSettings.FromPage
        Dim toPage As Integer = prDoc.PrinterSettings.ToPage
        determinePagesToPrint()
        If prDoc.PrinterSettings.PrintRange = PrintRange.SomePages Then
            prDoc.PrinterSettings.FromPage = fromPage
            prDoc.PrinterSettings.ToPage = toPage
        End If

        If Me.prDoc.PrinterSettings.PrintRange = PrintRange.Selection Then
            prDoc.DocumentName = "selection"
        Else
            prDoc.DocumentName = selection.Net.Document.Name
            If prDoc.DocumentName = "" Then
                prDoc.DocumentName = "document"
            End If
            ' This positions the enumerator on the first net. With no nets it returns here.
            If prNetsToPrintEnumerator.MoveNext() = False Then Return
        End If

        prPageNumber = 0
        ' The nets before FromPage are skipped, so no sheets are emitted for them.
        While prPageNumber + 1 < prDoc.PrinterSettings.FromPage AndAlso prNetsToPrintEnumerator.MoveNext()
            prPageNumber += 1
        End While
    End Sub

    Private Sub prDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) _
    Handles prDoc.EndPrint

        ' Clearing the enumerator makes prDoc_PrintPage return early outside a print job.
        prNetsToPrintEnumerator = Nothing
        prPageNumber = 0
    End Sub


#Region " Printer & page settings "
    Public Sub PageSetup(ByVal es As PNML.IPNMLSelectionRO)
        selection = es
        If printerSettingsFoundValid = False Then
            MessageBox.Show("No printer is set ... cannot continue.")
            Return
        End If
        Me.psDialog.ShowDialog()

    End Sub


    ''' <summary>
    ''' Printerinstellingen geldig?
    ''' </summary>
    ''' <remarks>
    ''' Wordt eenmaal bepaald via prDoc.PrinterSettings.IsValid en daarna onthouden.
    ''' </remarks>
    Private ReadOnly Property printerSettingsFoundValid() As Boolean
        Get
            ' Evaluated only on first access and then kept. Later printer changes are not
            ' seen.
            Static valid As Boolean = prDoc.PrinterSettings.IsValid
            Return valid
        End Get
    End Property

#End Region

    Public Function CanPrint(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        ' Printing needs a non-empty document and valid printer settings.
        If sel.Net.Document.IsEmpty Then
            Return False
        End If
        If printerSettingsFoundValid = False Then
            Return False
        End If
        Return True
    End Function

End Class
