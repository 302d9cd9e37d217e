Namespace PNMLExtension
Partial Public Class LabelEditor
    Inherits System.Windows.Forms.UserControl

private components as System.ComponentModel.IContainer

protected overrides Sub Dispose(disposing as Boolean)
	if disposing AndAlso not components is nothing then
		components.Dispose()
	end if
	MyBase.dispose(disposing)
End Sub
<System.Diagnostics.DebuggerStepThrough()> private Sub InitializeComponent()
    components = new System.ComponentModel.Container()

End Sub
End Class
End Namespace
