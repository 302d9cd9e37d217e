using PNML;
using PNMLUtilities;

namespace PNMLTokenGame {
	/// <summary>
	/// Yields true or false for a case.
	/// </summary>
	public delegate bool PNMLCasePropertyDelegate(PNMLCase tokenCase);

	/// <summary>
	/// Factory delegate to provide the token game with appropriate token game task processor
	/// </summary>
	public delegate IPNMLTimedTaskProcessor TaskProcessorProvider(PNMLDocument doc);

	/// <summary>
	/// Factory delegate type to provide the token game with appropriate firing sequence handler
	/// </summary>
	public delegate FiringSequenceHandler FsqHandlerProvider(PNMLEditState es, IUndoManager um, PNMLHalfFiringApplier ha);
}
