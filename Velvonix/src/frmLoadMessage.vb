' Form whose constructor only builds its designer-created controls.
Namespace Velvonix
Partial Class frmLoadMessage

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
End Namespace
