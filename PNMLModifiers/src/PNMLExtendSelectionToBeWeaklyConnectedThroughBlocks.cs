  using System;
using System.Collections.Generic;

using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	/// <summary>
	/// The general idea behind this is to select all of the members
	///	of an abstract interaction place, for which at least one member
	///	of the ap, is already touched, which includes ports of page blocks.
	///	This is repeated recursively on selected ap places and pages,
	///	till the selection is weakly connected.
	/// </summary>
	public class PNMLExtendSelectionToBeWeaklyConnectedThroughBlocks : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			if (sel.IsEmpty) return false;
			IPNMLSelection twc = sel.WeaklyConnectedClosure;
			// Applies if the weakly connected closure adds anything, or a block and its members
			// are not selected together.
			if(!twc.Except(sel).IsEmpty)
				return true;
			foreach (var block in sel.Net.ContentAsSelection.Blocks)
			{
				bool bIsSelected = twc.Contains(block);
				foreach (var el in block.Members)
					if (twc.Contains(el)!=bIsSelected)
						return true;
			}
			return false;
		}

		public override void Apply(IPNMLSelection sel)
		{
			if (sel.IsEmpty) return;
			IPNMLs<PNMLBlock> inside = new PNMLs<PNMLBlock>();
			IPNMLs<PNMLBlock> outside = new PNMLs<PNMLBlock>();
			// Blocks already selected start inside; all others start outside.
			foreach (var block in sel.Net.ContentAsSelection.Blocks)
				if(sel.Contains(block))
					inside.Add(block);
				else
					outside.Add(block);
			sel.AddRange(sel.WeaklyConnectedClosure);
			for (bool ex=true; ex; )
			{
				ex = false;
				var justGotInside = new PNMLs<PNMLBlock>();
				// An outside block with any selected member is itself selected and moves inside.
				foreach (var block in outside)
					foreach(var member in block.Members)
						if (sel.Contains(member))
						{
							sel.Add(block);
							justGotInside.Add(block);
							break;
						}
				if (!justGotInside.IsEmpty)
				{
					inside.AddRange(justGotInside);
					outside.RemoveRange(justGotInside);
					ex = true;
				}
				// Every member of a block that is inside, including one selected just now, is
				// selected too.
				foreach(var curl in inside)
					foreach (var el in curl.Members)
						if (!sel.Contains(el))
						{
							sel.Add(el);
							ex = true;
						}
				// Blocks already expanded need no second pass; only newly added ones are handled
				// next round.
				inside.Clear();
				// The loop repeats while anything was added, so it stops once the closure and
				// block membership are stable.
				if (ex)
					sel.AddRange(sel.WeaklyConnectedClosure);
			}
		}
	}
}
