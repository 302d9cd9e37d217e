' Declares a callback that receives a changed value together with its string key.
Namespace Velvonix
Friend Interface IObjectChangeHandler
	Sub Changed(ByVal key As String, ByVal newValue As Object)
End Interface
End Namespace
