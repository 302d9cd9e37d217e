/*
 * Declares an undo/redo contract with availability flags, single-step and full traversal, and
 * clearing.
 */
namespace PNMLUtilities
{
	public interface IUndoManager
	{
		bool CanUndo
		{
			get;
		}
		bool CanRedo
		{
			get;
		}
		void Undo();
		void Redo();
		void UndoAll();
		void RedoAll();
		void ToUndo();
		void UnToUndo();
		void Clear();
	}
}
