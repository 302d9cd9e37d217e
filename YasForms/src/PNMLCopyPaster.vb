' Passes copying and pasting of net documents to the CopyPaste helper. Scale is kept here and
' applied when a net is copied as an image.
Imports PNML

Public Class PNMLCopyPaster
    Inherits System.ComponentModel.Component

#Region "Form Management"

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        ' Adding to the container ties this component's disposal to the container.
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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private _scale As Single = 1.0

    Public Property Scale() As Single
        Get
            Return _scale
        End Get
        Set(ByVal value As Single)
            _scale = value
        End Set
    End Property

    Public Sub Copy(ByVal doc As PNMLDocument)
        CopyPaste.CopyPNMLDocument(doc)
    End Sub

    Public Sub CopyAsImage(ByVal net As PNMLNet, ByVal asUmlAd As Boolean)
        ' Scale is read at call time, so set it before copying.
        CopyPaste.CopyAsImage(net, asUmlAd, Scale)
    End Sub

    Public Function Copied() As PNML.PNMLDocument
        Return CopyPaste.PNMLDocumentToPaste()
    End Function
End Class
