using System;
using PNML.Observation;
using System.Drawing;
using PNML.Collections;

using Namespace = System.String;

namespace PNML
{
	//#######################################################################
	/// <summary>
	/// The PNMLProcess abstract class. 
	/// This classes associates the sources and sinks
	/// of a node as computed over the pseudo-net.
	/// Places and Transitions will extend this class.
	/// </summary>
	public abstract class PNMLProcess : PNMLNode
	{
		/// <summary>
		/// Constructor
		/// 
		/// Id will be assigned
		/// </summary>
		/// <param name="parent">the net containing the node, <c>null</c> for orphans</param>
		/// <param name="dimension">size in pixels</param>
		/// <param name="center">center coordinates</param>
		protected PNMLProcess(Point center, Size dimension, IPNMLNet parent)
			: base(center,dimension,parent)
		{}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="parent">the net containing the node, <c>null</c> for orphans</param>
		/// <param name="dimension">size in pixels</param>
		/// <param name="center">center coordinates</param>
		/// <param name="id">id of this node</param>
		protected 
			PNMLProcess(Point center, Size dimension, IPNMLNet parent, Namespace id)
			: base(center,dimension,parent,id)
		{}
		//-----------------------------------------------------------------------
		/// <summary>
		/// List of the incoming arcs 
		/// </summary>
		public override IPNMLsRO<PNMLArc> InputArcsWithVirtual
		{
			get
			{
				// Biflow arcs count both as input and as output.
				PNMLs<PNMLArc> ones = new PNMLs<PNMLArc>();
				ones.AddRange(
					ConnectingArcsWithVirtualFor("inflow")
					);
				ones.AddRange(
					ConnectingArcsWithVirtualFor("biflow")
					);
				return ones;
			}
		}

		/// <summary>
		/// List of the outgoing arcs 
		/// </summary>
		public override IPNMLsRO<PNMLArc> OutputArcsWithVirtual
		{
			get
			{
				// Output arcs are outflow plus biflow arcs; a biflow arc is also in
				// InputArcsWithVirtual.
				PNMLs<PNMLArc> ones = new PNMLs<PNMLArc>();
				ones.AddRange(
					ConnectingArcsWithVirtualFor("outflow")
					);
				ones.AddRange(
					ConnectingArcsWithVirtualFor("biflow")
					);
				return ones;
			}
		}

		//------------------------------------------------------------------------
		/// <returns> precise if the node joins arcs </returns>
		public bool Joins
		{
			get
			{
				// True only for two or more incoming arcs; zero or one arc is not a join.
				return !InputArcsWithVirtual.IsEmpty  && !InputArcsWithVirtual.IsSingleton;
			}
		}

		//-----------------------------------------------------------------------
		/// <returns> precise if the node splits arcs </returns>
		public bool Splits
		{
			get
			{
				// True only for two or more outgoing arcs.
				return !OutputArcsWithVirtual.IsEmpty  && !OutputArcsWithVirtual.IsSingleton;
			}
		}
	} //class PNMLProcess
	//=========================================================================

} //namespace PNML
