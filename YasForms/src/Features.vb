''' <summary>
''' Fixed flags: experimental mode off, plus the shared two-decimal number format.
''' </summary>
Public Module Features
    Friend ReadOnly Property ExperimentalMode() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Const DoubleFormat = "#######0.##"
End Module
