Imports PNML
Imports PNMLIO

Namespace PNMLExtension
	''' <summary>
	''' An extension made of other extensions. Every call is passed to the members in array order.
	''' </summary>
	Public Class ExtensionSequence
		Inherits Extension

		''' <summary>
		''' Members of the sequence.
		''' </summary>
		''' <remarks>Initialized with the empty ExtensionSequence.</remarks>
		protected _members As PNMLExtension.Extension() = New ExtensionSequence(-1) {}
        protected ReadOnly Property Members() As Extension()
            Get
                Return _members
            End Get
        End Property
		''' <summary>
		''' Leaves the sequence with zero members.
		''' </summary>
		Public Sub New()
		End Sub

		Public Sub New(exts As Extension())
			MyBase.new()
			' The caller's array is used as is. Nothing entries are replaced in place by the
			' shared empty sequence, so the loops need no null checks.
			_members = exts
			Dim i As Integer
			For i = 0 To _members.Length-1
				If _members(i) Is Nothing Then
					_members(i) = Empty()
				End If
			Next
		End Sub

#Region " IPNMLExtensionSerializer implementation "
		''' <summary>
		''' Invokes the corresponding method for each member extension in the sequence in order.
		''' </summary>
		Protected Overrides Sub readXml(node As Xml.XmlNode, obj As PNMLObject)
			Dim member As PNMLIO.IPNMLExtensionSerializer
			' Member order sets the order in which tool-specific XML is read and written.
			For Each member In Members
				member.ReadXml(node, obj)
			Next
		End Sub

		Protected Overrides Sub writeXml(wtr As Xml.XmlWriter, obj As PNMLObject)
			Dim member As PNMLIO.IPNMLExtensionSerializer
			For Each member In Members
				member.WriteXml(wtr, obj)
			Next
		End Sub


		''' <summary>
		''' Collect all the editors for the given object.
		''' </summary>
        Public Overrides Function GetLabelEditors(obj As PNMLobject) As LabelEditor()
            Dim ar As New ArrayList()
            Dim ext As Extension
            For Each ext In Members
                ' Each member must return an array, possibly empty, because AddRange throws on
                ' Nothing.
                ar.AddRange(ext.GetLabelEditors(obj))
            Next
            ' With no editors, the upper bound is -1, which gives a zero-length array.
            Dim ret(ar.Count - 1) As LabelEditor
            ar.CopyTo(ret)
            Return ret
        End Function
		''' <summary>
		''' Zero member sequence.
		''' </summary>
		''' <returns>A sequence of no members.</returns>
		Public shared Function Empty() as ExtensionSequence
			' A Static local is initialized once, so every call returns the same memberless
			' sequence.
			Static instance As New ExtensionSequence()
			Return instance
		End Function

		''' <summary>
		''' A sequence reports no tool namespace of its own.
		''' </summary>
		Public Overrides ReadOnly Property ToolNamespace As System.Uri
			Get
				Return nothing
			End Get
		End Property
#End Region

	End Class
End Namespace
