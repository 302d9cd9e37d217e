' StringLogger keeps messages in the order logged under a fixed activity label. ErrorLogger treats
' its own messages as errors and holds a second StringLogger with the same activity, reached
' through NonFatal, for warnings.
Namespace PNMLUtilities
Public Class StringLogger
    Private _msgs As New Collections.Specialized.StringCollection
    Private _activity As String
    Public ReadOnly Property Activity() As String
        Get
            Return _activity
        End Get
    End Property

    Public Sub New(ByVal activity As String)
        _activity = activity
    End Sub

    Public Sub Log(ByVal msg As String)
        _msgs.Add(msg)
    End Sub

    Public ReadOnly Property Logs() As Collections.IEnumerable
        Get
            Return _msgs
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _msgs.Count
        End Get
    End Property


    ReadOnly Property JoinedLogs(ByVal terminator As String) As String
        Get
            Dim result As String = ""
            Dim s As String
            For Each s In _msgs
                ' A terminator follows every message, including the last. For example, messages
                ' "a" and "b" with "; " give "a; b; ", and no messages give an empty string.
                result &= s & terminator
            Next
            Return result
        End Get
    End Property
End Class

Public Class ErrorLogger
    Inherits StringLogger

    Private _warnings As StringLogger

    Sub New(ByVal activity As String)
        MyBase.New(activity)
        _warnings = New StringLogger(activity)
    End Sub

    ReadOnly Property NonFatal() As StringLogger
        Get
            Return _warnings
        End Get
    End Property
End Class
End Namespace
