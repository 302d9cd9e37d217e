' Shows three live simulation figures (current time, cases generated, cases completed) in labels.
' Each figure sits in an observable object behind a read-only property, and the constructor
' registers a callback on each so that a change to any value rewrites its own label.
' InitializeComponent must run before the callbacks are registered, because they write to the
' designer's labels.
Imports PNMLUtilities

Namespace UserControls
Public Class CurrentSimulationCounts
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        myInitialize()
    End Sub

    Private Sub myInitialize()
        Me.CurrentNrCasesGenerated.AddObserver(AddressOf reflectCurrentNrCasesGenerated)
        Me.CurrentNrCasesCompleted.AddObserver(AddressOf reflectCurrentNrCasesCompleted)
        Me.CurrentTime.AddObserver(AddressOf reflectCurrentTime)

    End Sub

    Public ReadOnly Property CurrentTime() As IDoubleObservable
        Get
            ' A Static local in an instance getter belongs to this control instance; it is created
            ' at 0 on first access and the same object is returned afterwards.
            Static _CurrentTime As New DoubleObservable(0.0)
            Return _CurrentTime
        End Get
    End Property

    Public ReadOnly Property CurrentNrCasesGenerated() As IIntegerObservable
        Get
            Static _CurrentNrCasesGenerated As New IntegerObservable(0)
            Return _CurrentNrCasesGenerated
        End Get
    End Property

    Public ReadOnly Property CurrentNrCasesCompleted() As IIntegerObservable
        Get
            Static _CurrentNrCasesCompleted As New IntegerObservable(0)
            Return _CurrentNrCasesCompleted
        End Get
    End Property

    Private Sub reflectCurrentTime()
        If CurrentTime.IsDefined Then
            ' The format drops trailing zeros and keeps at most two decimals: 12.5 shows "12.5",
            ' 3.456 shows "3.46", 0 shows "0"; while the value is not defined the label keeps its
            ' previous text.
            lbNow.Text = CurrentTime.Value.ToString("#######0.##")
        End If
    End Sub

    Private Sub reflectCurrentNrCasesGenerated()
        If CurrentNrCasesGenerated.IsDefined Then
            lbNrCasesGenerated.Text = CurrentNrCasesGenerated.Value.ToString("#######0.##")
        End If
    End Sub

    Private Sub reflectCurrentNrCasesCompleted()
        If CurrentNrCasesCompleted.IsDefined Then
            lbNrCasesCompleted.Text = CurrentNrCasesCompleted.Value.ToString("#######0.##")
        End If
    End Sub


End Class
End Namespace
