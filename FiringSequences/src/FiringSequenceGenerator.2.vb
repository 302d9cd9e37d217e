Imports PNMLTokenGame

Namespace FiringSequences
    ''' <summary>
    ''' A base implementation of IFiringSequenceGenerator
    ''' </summary>
    Partial Public MustInherit Class FiringSequenceGenerator : Implements IFiringSequenceGenerator
    End Class
End Namespace
