' Property form subclass whose constructor only runs designer initialization.
Namespace Velvonix
Friend Class InPageProperties
    Inherits PNMLObjectPropertyForm

    Friend Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
