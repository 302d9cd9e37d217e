' Declares three delegate signatures: a sub taking a transition, case and role, plus functions
' returning a firing-sequence handler and a role's tasks.
Imports PNML

Public Delegate Sub Consumer(ByVal trans As PNMLTransition, ByVal tokenCase As PNMLCase, ByVal role As PNMLRole)

Public Delegate Function FsqHandlerProvider(ByVal es As PNMLEditState, ByVal um As PNMLUtilities.IUndoManager, ByVal ha As PNMLHalfFiringApplier) As FiringSequenceHandler

Public Delegate Function TasksProvider(ByVal role As PNMLRole) As PNML.Collections.IPNMLTasksCountableRO
