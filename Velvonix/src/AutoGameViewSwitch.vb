Option Explicit On 
Option Strict On

Imports PNMLUtilities

Namespace Velvonix
''' <summary>
''' Provides a switch for switching between diagram view and report view in auto game view.
''' </summary>
Public Class AutoGameViewSwitch

#Region " Code "

    ''' <summary>
    ''' InitializeComponent must run before myInitialize, which sets the radio buttons it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        myInitialize()
    End Sub

    ''' <summary>
    ''' Gets or Sets whether the report or diagram view is active in
    '''  auto game view.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ViewingReport() As Boolean
        Get
            Return Me._viewingReport.Value
        End Get
        Set(ByVal Value As Boolean)
            'if no change is required, return
            If Me._viewingReport.Value = Value Then Exit Property
            'change observable's value, which will take care of reflecting the
            '   change in viewingreport to the control in myInitialize
            Me._viewingReport.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Reflects whether the report or diagram view is active in
    '''  auto game view to the control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub reflectSwitchView()
        ' Each assignment raises CheckedChanged, which calls reflectRbChange while this method is
        ' still running.
        If ViewingReport Then
            Me.rbViewDiagram.Checked = False
            Me.rbViewReport.Checked = True
        Else
            Me.rbViewDiagram.Checked = True
            Me.rbViewReport.Checked = False
        End If
    End Sub

    Private Sub reflectRbChange()
        ' Static flag stops re-entry: setting ViewingReport notifies reflectSwitchView, whose
        ' button changes raise CheckedChanged and call back here.
        Static inReflectrbChange As Boolean = False
        If inReflectrbChange Then Exit Sub
        inReflectrbChange = True
        'the following line not only sets _viewMode, but also
        '  updates all observers to set
        '  the radiobuttons so that the correct button is depressed
        Me.ViewingReport = Me.rbViewReport.Checked
        inReflectrbChange = False
    End Sub

    ''' <summary>
    ''' Initializes the user control
    ''' </summary>
    ''' <remarks>Called by the constructor
    ''' </remarks>
    Private Sub myInitialize()
        'initializes the viewingreport flag
        reflectSwitchView()
        'keep viewingreport consistent
        OnAutoGameViewChanged(AddressOf reflectSwitchView)
    End Sub

#End Region

#Region " AutoGameView Changed Observable Stuff "

    ''' <summary>
    ''' Starts true, so a new switch shows the report; each change calls every observer, including
    ''' reflectSwitchView.
    ''' </summary>
    Private _viewingReport As New BooleanObservable(True)

    ''' <summary>
    ''' Adds a listener to the autoGameView state. This listener will be
    '''  notified when the value of this state changes.
    ''' </summary>
    ''' <param name="obs">The listener</param>
    ''' <remarks></remarks>
    Public Sub OnAutoGameViewChanged(ByVal obs As ObserverDelegate)
        ' Registered observers also fire for changes made through the radio buttons.
        _viewingReport.AddObserver(obs)
    End Sub

#End Region

    ''' <summary>
    ''' Both buttons route here; the view is taken from rbViewReport alone.
    ''' </summary>
    Private Sub rbViewDiagram_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbViewDiagram.CheckedChanged
        reflectRbChange()
    End Sub

    Private Sub rbViewReport_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbViewReport.CheckedChanged
        reflectRbChange()
    End Sub
End Class
End Namespace
