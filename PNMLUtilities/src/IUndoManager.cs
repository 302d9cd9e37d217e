namespace PNMLUtilities
{
	/// <summary>
	/// Interface to an undo/redo manager.
	/// </summary>
	public interface IUndoManager
	{
		/// <summary>
		/// Returns true if undo is possible; check it before calling Undo on the manager.
		/// </summary>
		bool CanUndo { get;}

		bool CanRedo{ get;}
		//Returns true if redo is possible.

		void Undo();
		//Perform an undo.

		void Redo();
		//Perform a redo.

		void UndoAll();
		//Perform all possible undos.

		void RedoAll();
		//Perform all possible redos.

		void ToUndo();
		//Add a command to undo a marked operation.

		void UnToUndo();
		//Remove commands from undo that could not be performed.

		void Clear();
		//Clear the undo/redo manager.
	}
}
