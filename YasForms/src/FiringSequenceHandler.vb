' Base firing-sequence handler in which every member is inert: pushed half-firings are ignored,
' import and export report unavailable and do nothing, and undo, redo and clear notifications are
' ignored. A subclass overrides what it supports.
Imports PNML
Imports System
Imports PNMLExtension

Public Class FiringSequenceHandler
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Receives each half-firing as it is applied; discarded here.
    ''' </summary>
    Public Overridable Sub Push(ByVal hf As PNML.PNMLHalfFiring)

    End Sub

    Public Overridable ReadOnly Property CanImport() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property CanExport() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Sub Export()
    End Sub

    Public Overridable Sub Import()
    End Sub

    Public Overridable Sub ReflectUndo()
    End Sub

    Public Overridable Sub ReflectRedo()
    End Sub

    Public Overridable Sub ReflectUndoAll()
    End Sub

    Public Overridable Sub ReflectRedoAll()
    End Sub
    Public Overridable Sub ReflectClear()
    End Sub
End Class
