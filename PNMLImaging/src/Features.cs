using PNML;
using PNMLUtilities;

namespace PNMLImaging
{
	/// <summary>
	/// The drawing switches the painters read. Each is an observable, so a program can keep it as a
	/// setting and redraw when it changes.
	/// </summary>
	public sealed class Features
	{
		private Features(){}

		public static readonly BooleanObservable DrawAssignedNames = new BooleanObservable(true);
		public static readonly BooleanObservable DrawIdentifiers = new BooleanObservable(false);
		public static readonly BooleanObservable DrawStores = new BooleanObservable(true);
		public static readonly BooleanObservable DrawJoinAndSplitChannels = new BooleanObservable(true);
		public static readonly BooleanObservable DrawOneToOneChannels = new BooleanObservable(true);
		public static readonly BooleanObservable DrawCapacityChannels = new BooleanObservable(true);
		public static readonly BooleanObservable DrawBeginAndEndChannels = new BooleanObservable(true);
		public static readonly BooleanObservable MarkTimednessOnUntimedTransitions = new BooleanObservable(false);
		public static readonly BooleanObservable DrawJoinAndSplitTransitions = new BooleanObservable(true);
		public static readonly BooleanObservable DrawOneToOneTransitions = new BooleanObservable(true);
		public static readonly BooleanObservable DrawConnectionTypeArrows = new BooleanObservable(true);
		public static readonly BooleanObservable DrawInhibitorArcs = new BooleanObservable(true);
		public static readonly BooleanObservable DrawResetterArcs = new BooleanObservable(true);
		public static readonly BooleanObservable DrawBiflows = new BooleanObservable(true);
		public static readonly BooleanObservable DrawArcsAsSplines = new BooleanObservable(false);
		public static readonly BooleanObservable DrawResetArcsDashed = new BooleanObservable(false);
		public static readonly BooleanObservable DrawShadows = new BooleanObservable(false);
		public static readonly BooleanObservable MarkCaseInventingArcs = new BooleanObservable(false);

		/// <summary>
		/// The label of an object as the switches ask for it: its name, its id, both as
		/// "(id) name", or "" when neither is shown.
		/// </summary>
		public static string NameToDisplay(IPNMLObject obj)
		{
			string name = obj.Name ?? "";
			if (!DrawIdentifiers.Value)
				return DrawAssignedNames.Value ? name : "";
			if (!DrawAssignedNames.Value || name == "")
				return "(" + obj.Id + ")";
			return "(" + obj.Id + ") " + name;
		}
	}
}
