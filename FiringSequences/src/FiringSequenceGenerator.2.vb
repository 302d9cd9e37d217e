Imports PNMLTokenGame

Namespace FiringSequences
    ''' <summary>
    ''' A base implementation of IFiringSequenceGenerator
    ''' </summary>
    Public MustInherit Class FiringSequenceGenerator : Implements IFiringSequenceGenerator
    End Class
End Namespace
