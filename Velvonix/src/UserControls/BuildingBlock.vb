' Shows a Petri net document as a thumbnail scaled to fill the control, and lets the user drag a
' copy of it out with the mouse. Global settings observers and every assignment to Net reapply
' place case sensitivity and transition timing to all nodes, then force emitters back to timed.
' Painting goes through redrawNet, which sets up the transform, then doDrawNet, which hands the
' net to a shared drawing visitor.
Option Explicit On
Option Infer Off
Imports System.ComponentModel.Design
Imports PNML
Imports PNML.Collections
Imports PNMLImaging
Imports PNMLUtilities
Imports BririBex
Namespace Velvonix.UserControls
Public Class BuildingBlock
    Inherits System.Windows.Forms.UserControl

#Region "data management"
    Private _doc As New PNMLDocument
#End Region


#Region " Constructors "
    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Designer instances skip observer wiring, which reads global settings.
        If Me.DesignMode Then Exit Sub
        ' Setup failures are swallowed, so the control still constructs, just without settings
        ' subscriptions.
        Try : myInitialize() : Catch ex As Exception : End Try
    End Sub

    Private Sub myInitialize()
        SetStyle(ControlStyles.UserPaint, True)
        ' Resizing triggers a repaint, so the scale is recomputed for the new size.
        SetStyle(ControlStyles.ResizeRedraw, True)
        Globals.General.Settings.newPlacesAreCaseSensitive.AddObserver(AddressOf reflectNewPlaceCase)
        reflectNewPlaceCase()
        Globals.General.Settings.newTransitionsAreTimed.AddObserver(AddressOf reflectNewTransTime)
        reflectNewTransTime()
    End Sub
#End Region

#Region "keep new nodes matching defaults"
    Private Sub reflectNewPlaceCase()
        Dim caseSensitive As Boolean = Globals.General.Settings.newPlacesAreCaseSensitive.Value
        Dim p As PNMLPlace
        For Each p In CType(Me.Net, PNMLNet).AllPlaces
            p.IsCaseSensitive = caseSensitive
        Next
        ' Called last in both handlers so emitters stay timed even when the timing setting is off.
        makeEmittersTimed()
    End Sub

    Private Sub reflectNewTransTime()
        Dim newTime As Boolean = Globals.General.Settings.newTransitionsAreTimed.Value
        Dim t As PNMLTransition
        For Each t In CType(Me.Net, PNMLNet).AllTransitions
            t.IsTimed = newTime
        Next
        makeEmittersTimed()
    End Sub

    Private Sub makeEmittersTimed()
        Dim t As PNMLTransition
        For Each t In CType(Me.Net, PNMLNet).AllTransitions
            If t.IsEmitter Then t.IsTimed = True
        Next
    End Sub
#End Region

#Region "draw the network"
    Private Shared Sub doDrawNet(ByVal docToDraw As PNMLNet, ByVal g As Graphics)
        ' Static locals are created once and shared by every control; each call only retargets the
        ' canvas to the current Graphics.
        Static nonPnmlVisitor As New GdiPlusCanvas
        Static nonGdiPlusDrawer As New visitEPNMLAndDrawPetrinet(nonPnmlVisitor)
        nonPnmlVisitor.Graphics = g
        nonGdiPlusDrawer.visitNet(docToDraw)
    End Sub

    Private Sub redrawNet(ByVal g As Graphics)
        Dim bb As Rectangle = CType(Me.Net, PNMLNet).ContentAsSelection.BoundingBox
        Dim sc As Single
        Dim expectedContentBoundsRelativeToGraphicsCenter As Drawing.Grid
        Dim offsetToNodeCenter As New Size(PNMLNode.DefaultSize.Width >> 1, PNMLNode.DefaultSize.Height >> 1)
        expectedContentBoundsRelativeToGraphicsCenter = New Drawing.Grid( _
         New Size(-bb.Width >> 1, -bb.Height >> 1), offsetToNodeCenter, _
         offsetToNodeCenter)
        bb = expectedContentBoundsRelativeToGraphicsCenter.Expanded(bb)
        Dim margin As Integer = 2
        g.TranslateTransform(margin, margin)
        ' Picks the tighter axis: a 104x54 control and a 200x100 box give min(100/200, 50/100) =
        ' 0.5.
        sc = CSng(Math.Min( _
         (Me.Width - 2 * margin) / CType(bb.Width, Double), _
         (Me.Height - 2 * margin) / CType(bb.Height, Double)))
        g.ScaleTransform(sc, sc)
        ' Transforms apply to points in reverse order: shift the box corner to the origin, scale,
        ' then offset by the margin.
        g.TranslateTransform(-bb.X, -bb.Y)
        ' Drawing errors are ignored so OnPaint never throws.
        Try
            doDrawNet(Me.Net, g)
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "public interface"
    Public Property Net() As PNMLDocument
        Get
            Return _doc
        End Get
        Set(ByVal Value As PNMLDocument)
            _doc = Value
            reflectNewPlaceCase()
            reflectNewTransTime()
        End Set
    End Property
#End Region

    Private Sub DragNetPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        DoDragDrop(CopyPaste.PNMLDataObject(CType(Me.Net, PNMLNet)), DragDropEffects.Copy)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Base painting is not called; the whole surface is drawn here.
        redrawNet(e.Graphics)
    End Sub
End Class
End Namespace
