''' <summary>
''' Holds a Double alongside its displayed text and turns the text red whenever the text does not
''' match the stored value at two decimals, or when a pluggable corrector function would change that
''' value. Setting Value writes the formatted text, which raises TextChanged. The TextChanged
''' handler reparses the text and recolours the box. SetCorrected installs the corrector, falling
''' back to identity for Nothing, and recolours at once.
''' </summary>
Public Class CorrectingDoubleTextBox

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Private Function doubleIdentity(ByVal x As Double) As Double
        Return x
    End Function

    Private _actualValue As Double = 0.0

    Private _corrector As Double2DoubleDelegate = AddressOf doubleIdentity

    Public ReadOnly Property CorrectedValue() As Double
        Get
            Return _corrector(_actualValue)
        End Get
    End Property

    Public Delegate Function Double2DoubleDelegate(ByVal x As Double) As Double

    Public Sub SetCorrected(ByVal d2dd As Double2DoubleDelegate)
        If d2dd Is Nothing Then
            _corrector = AddressOf doubleIdentity
        Else
            _corrector = d2dd
        End If
        markValidity()
    End Sub

    Public Property Value() As Double
        Get
            Return _actualValue
        End Get
        Set(ByVal value As Double)
            _actualValue = value
            Me.Text = _actualValue.ToString("#######0.##")
        End Set
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            If Text = "" Then
                Return False
            End If
            Try
                Return Convert.ToDouble(Me.Text).ToString("#######0.##") = _actualValue.ToString("#######0.##") AndAlso Math.Abs(_actualValue - CorrectedValue) < 0.000000001
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Private Sub markValidity()
        ' Static captures the colour from the first call only, so the original colour can be
        ' restored after an invalid spell.
        Static fgcolor As Color = MyBase.ForeColor
        If IsValid Then
            MyBase.ForeColor = fgcolor
        Else
            MyBase.ForeColor = Color.Red
        End If
    End Sub

    Private Sub me_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        Try
            Dim newValue As Double = Convert.ToDouble(Me.Text)
            ' The stored value is overwritten only when the text differs from it at two decimals.
            ' Setting Value to 1.23456 writes "1.23", and this keeps the more precise value.
            If _actualValue.ToString("#######0.##") <> Me.Text Then
                _actualValue = newValue
            End If
        Catch ex As Exception
        End Try
        markValidity()
    End Sub

End Class
