/*
 * Base firing sequence handler in which every member does nothing or returns false, so subclasses
 * override only what they support: receiving half firings, import and export gated by CanImport
 * and CanExport, and mirroring undo and redo changes.
 */
using PNML;

namespace PNMLTokenGame {
	public class FiringSequenceHandler {
		public virtual void Push(PNMLHalfFiring hf) { }

		#region External interface of FiringSequenceLog

		public virtual bool CanImport { get { return false; } }
		public virtual bool CanExport { get { return false; } }

		public virtual void Export() { }
		public virtual void Import() { }

		#endregion

		#region External interface to reflect undo/redo changes

		public virtual void ReflectUndo() { }
		public virtual void ReflectRedo() { }
		public virtual void ReflectUndoAll() { }
		public virtual void ReflectRedoAll() { }
		public virtual void ReflectClear() { }

		#endregion
	}
}
