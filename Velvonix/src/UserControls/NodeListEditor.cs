/*
 * Shows a checked list of the non-store places in a transition's container and ticks those already
 * linked to the transition by an arc of a given type. LoadTransitionArcs stores the transition and
 * arc type, then rebuilds the arc map and the list. Commit compares each tick with the stored arcs
 * and deletes or creates arcs to match. Commit reads list item i together with
 * _siblingRefOrPlaces[i], so the two must stay in the same order between load and commit.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Specialized;
using PNML;
using PNML.Collections;
using PNMLModifiers;
using PNMLImaging;

namespace Velvonix.UserControls
{
	public class NodeListEditor : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components;

		PNMLTransition _subject;

		// String arctype; for enabling or deabling
		string _arcType;

		/// <summary>
		/// Non-store places of the transition's container, filled in the same order as the list
		/// items.
		/// </summary>
		ArrayList _siblingRefOrPlaces;

		// Adjacent Reference OR Place Nodes
		HybridDictionary _adjacentArcs;
		PNMLs<PNMLRefOrPlace> _adjacentRefOrPlaces;

		CheckedListBox clbTransitionArcEditor = new CheckedListBox();

		public NodeListEditor()
		{
			// This call is required by the Windows.Forms Form Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		////	Form Designer Generated Code	////
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.clbTransitionArcEditor = new System.Windows.Forms.CheckedListBox();
			this.SuspendLayout();
			// 
			// clbTransitionArcEditor
			// 
			this.clbTransitionArcEditor.CausesValidation = false;
			this.clbTransitionArcEditor.CheckOnClick = true;
			this.clbTransitionArcEditor.Dock = System.Windows.Forms.DockStyle.Fill;
			this.clbTransitionArcEditor.Location = new System.Drawing.Point(0, 0);
			this.clbTransitionArcEditor.Name = "clbTransitionArcEditor";
			this.clbTransitionArcEditor.Size = new System.Drawing.Size(152, 184);
			this.clbTransitionArcEditor.TabIndex = 12;
			// 
			// NodeListEditor
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.clbTransitionArcEditor);
			this.Name = "NodeListEditor";
			this.Size = new System.Drawing.Size(152, 184);
			this.ResumeLayout(false);

		}
		#endregion

		PNMLTransition subject
		{
			get { return _subject; }
		}

		string arcType
		{
			get { return _arcType; }
		}

		private void initAdjacents()
		{
			_adjacentRefOrPlaces = new PNMLs<PNMLRefOrPlace>();
			_adjacentArcs = new HybridDictionary();
			foreach (PNMLTransPlaceArc arc in subject.ConnectingArcsFor(arcType))
			{
				_adjacentRefOrPlaces.Add(arc.placeNode);
				// Keyed by place Id so Commit can find a sibling's existing arc; a second arc to
				// the same place would make Add throw.
				_adjacentArcs.Add(arc.placeNode.Id, arc);
			}
		}

		private void initAll()
		{
			_siblingRefOrPlaces = new ArrayList();
			foreach (PNMLPlace p in subject.Container.place)
			{
				if (!p.IsStore)
					_siblingRefOrPlaces.Add(p);
			}
		}

		private void initEditList()
		{
			initAdjacents();
			initAll();
			clbTransitionArcEditor.BeginUpdate();
			clbTransitionArcEditor.Items.Clear();
			foreach (PNMLRefOrPlace p in _siblingRefOrPlaces)
				clbTransitionArcEditor.Items.Add(Features.NameToDisplay(p), _adjacentRefOrPlaces.Contains(p));
			clbTransitionArcEditor.EndUpdate();
		}

		public void LoadTransitionArcs(PNMLTransition trans, string arctype)
		{
			_subject = trans;
			_arcType = arctype;
			initEditList();
		}

		public void Commit()
		{
			// With no loaded transition, or one that cannot have special arcs, nothing is changed.
			if (_subject != null && _subject.CanHaveSpecialArcs)
			{	// here simplle find the differences and semichange them
				PNMLs<PNMLTransPlaceArc> arcremovals = new PNMLs<PNMLTransPlaceArc>();
				PNMLs<PNMLRefOrPlace> arcadditions = new PNMLs<PNMLRefOrPlace>();

				for (int i = 0 ; i <= _siblingRefOrPlaces.Count - 1 ; i++)
				{
					PNMLRefOrPlace node = (PNMLRefOrPlace)_siblingRefOrPlaces[i];
					// which are not checked Remove Arc

					PNMLTransPlaceArc arc = null;
					// The HybridDictionary indexer gives null for a missing Id, so arc stays null
					// for places with no arc yet.
					try		{arc = (PNMLTransPlaceArc)_adjacentArcs[node.Id];}
					catch (Exception)	{}

					// For example, a ticked place with no arc is queued for connection, and an
					// unticked place with an arc is queued for removal.
					if (null == arc && clbTransitionArcEditor.GetItemChecked(i))	// checked but there's no arc
					{
						arcadditions.Add(node);
					}
					else if (null != arc && !clbTransitionArcEditor.GetItemChecked(i))
					{
						arcremovals.Add(arc);
					}
				}

				// All removals run before any addition, and both use the arc type given at load.
				foreach (PNMLTransPlaceArc arc in arcremovals)
					arc.Delete();

				foreach (PNMLRefOrPlace node in arcadditions)
					PNMLConnectHereWithType.Connect(node, _subject, arcType);
			}
		}
	}
}
