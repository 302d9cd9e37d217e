Namespace FiringSequences
''' <see name="PNMLProperties.IPNMLProperty" />
Public MustInherit Class FiringSequenceGenerator : Implements IFiringSequenceGenerator
    ''''''''''''''''''''''''
    ''' <seealso cref="PNML.IPNMLSelectionRO" />
    Public MustOverride Function Execute(ByVal sel As PNML.IPNMLSelectionRO) As FiringSequence Implements IFiringSequenceGenerator.Execute
    ''''''''''''''''''''''''
    ''' <seealso cref="PNML.PNMLNet" />
    Public MustOverride Function Execute(ByVal net As PNML.PNMLNet) As FiringSequence Implements IFiringSequenceGenerator.Execute
End Class
End Namespace
