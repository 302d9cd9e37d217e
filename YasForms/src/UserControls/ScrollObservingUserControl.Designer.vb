Namespace UserControls
Partial Class ScrollObservingUserControl
    Inherits System.Windows.Forms.UserControl

    Private Sub InitializeComponent()
        ' 
        ' ScrollObservingUserControl
        ' 
        Me.Name = "ScrollObservingUserControl"
    End Sub

End Class
End Namespace
