' Hands out sequential integers starting at 1; every read of nextId advances the counter.
Namespace PNMLUtilities
Public Class idFactory
    Private _id As Integer = 0
    ReadOnly Property nextId() As Integer
        Get
            _id += 1
            Return _id
        End Get
    End Property
End Class
End Namespace
