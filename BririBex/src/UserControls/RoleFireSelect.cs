/*
 * Shows one box per role, each listing the tasks that role can currently perform. Selecting a task
 * in a box fires it through a callback. RoleFireSelect acts as the role picker:
 * StartPickingRolesFor stores the net, the firing callback and the task provider, then rebuilds
 * the boxes. RoleFire boxes are reused and added or removed to match the role count, refilled from
 * the provider, and laid out left to right. Boxes with no tasks hide themselves and take no space
 * in the layout.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLTokenGame;
using BaseControls;

namespace BririBex.UserControls
{
	public class RoleFireSelect : System.Windows.Forms.UserControl, IPNMLRolePicker
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		private System.Windows.Forms.Panel pnDummy;

		private IPNMLNet _net;
		private Consumer _consumer;
		private TasksProvider _tasksProvider;

		/// <summary>
		/// Holds the RoleFire boxes in display order. The box for the null role, when present, is
		/// always last.
		/// </summary>
		private readonly ArrayList _roleBoxes = new ArrayList();
		//-------------------------------------------
		public RoleFireSelect()
		{
			InitializeComponent();
		}
		//-------------------------------------------
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.pnDummy = new System.Windows.Forms.Panel();
			this.VisibleChanged += new System.EventHandler(this.roleFireSelect_VisibleChanged);
			this.Load += new System.EventHandler(this.roleFireSelect_Load);
			this.SizeChanged += new System.EventHandler(this.roleFireSelect_SizeChanged);
			this.SuspendLayout();
			// 
			// pnDummy
			// 
			this.pnDummy.AutoScroll = true;
			this.pnDummy.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnDummy.Location = new System.Drawing.Point(0, 0);
			this.pnDummy.Name = "pnDummy";
			this.pnDummy.Size = new System.Drawing.Size(768, 136);
			this.pnDummy.TabIndex = 0;
			// 
			// RoleFireSelect
			// 
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.pnDummy);
			this.Name = "RoleFireSelect";
			this.Size = new System.Drawing.Size(768, 136);
			this.ResumeLayout(false);
		}
		#endregion
		//-------------------------------------------
		public void StartPickingRolesFor(IPNMLNet net, Consumer consumer, TasksProvider prov)
		{
			_net = net;
			_consumer = consumer;
			_tasksProvider = prov;
			updateRoleBoxes();
		}
		//-------------------------------------------
		private void updateRoleBoxes()
		{
			SuspendLayout();
			// A null-role box is needed when some transition in the document has no possible
			// roles. It is kept only when the document reports IsCaseSensitive.
			bool nullable = false;
			PNMLs<PNMLRole> roles = new PNMLs<PNMLRole>();
			foreach(PNMLTransition trans in ((IPNMLObject)_net).Document.AllTransitions())
				if(trans.PossibleRoles.IsEmpty)
					nullable = true;
				else
					foreach(PNMLRole ro in trans.PossibleRoles)
						roles.Add(ro);

			if(nullable)nullable = ((IPNMLObject)_net).Document.IsCaseSensitive;
			
			int nroles = roles.Count;
			if(nullable)
				++nroles;
			// Surplus boxes are dropped from the end of the list. For each one, the last RoleFire
			// control in the panel is removed and disposed.
			while(_roleBoxes.Count > nroles)
			{
				_roleBoxes.RemoveAt(_roleBoxes.Count-1);
				for(int k = pnDummy.Controls.Count-1; k >= 0; --k)
					if(pnDummy.Controls[k] is RoleFire)
					{
						Control surplus = pnDummy.Controls[k];
						pnDummy.Controls.RemoveAt(k);
						surplus.Dispose();
						break;
					}
			}
			// nothing to show if no roles
			if(nroles == 0)
			{
				// With no roles the control hides itself and leaves the remaining steps undone.
				Visible = false;
				this.ResumeLayout();
				return;
			}
			while(_roleBoxes.Count < nroles)
			{
				RoleFire rf = new RoleFire();
				pnDummy.Controls.Add(rf);
				if(_roleBoxes.Count > 0)
				{
					RoleFire previous = (RoleFire) _roleBoxes[_roleBoxes.Count-1];
					// New boxes are placed right after the previous one with a 2-pixel gap.
					// placeRoleBoxes later recomputes every position.
					rf.Left = previous.Right + 2;
				}
				_roleBoxes.Add(rf);
			}
			int k0 = 0;
			foreach(PNMLRole r in roles)
			{
				RoleFire rf = (RoleFire) _roleBoxes[ k0++];
				rf.SetRole(r);
				rf.SetConsumer(_consumer);
				rf.SetTasksProvider(_tasksProvider);
			}
			if(nullable)
			{
				// After the loop, k0 equals the number of named roles, so the null-role box is the
				// final slot.
				RoleFire rf = (RoleFire) _roleBoxes[ k0];
				rf.SetRole(null);
				rf.SetConsumer(_consumer);
				rf.SetTasksProvider(_tasksProvider);
			}
			updateContent();
			this.ResumeLayout();
			// If the control was hidden, this can raise VisibleChanged, whose handler runs
			// updateRoleBoxes once more. That second pass does not recurse, because Visible is
			// already true by then.
			Visible = true;
		}
		//-------------------------------------------
		private void updateContent()
		{
			foreach(RoleFire rf in _roleBoxes)
				rf.UpdateContent();
			placeRoleBoxes();
		}
		//-------------------------------------------
		private void placeRoleBoxes()
		{
			// Only boxes with tasks take space. For example, two boxes 128 wide get lefts 0 and
			// 130, and left ends at 260.
			int left = 0;
			foreach(RoleFire rf in _roleBoxes){
				if(rf.NrTasks > 0){
					rf.Left = left;
					left += rf.Width+2;
				}
			}
			int horScrollSpace = 0;
			// The trailing gap is removed before comparing with the control width. If the boxes
			// overflow, 15 pixels are kept free at the bottom for the horizontal scroll bar.
			if(left-2 > this.Width )
				horScrollSpace = 15;
			foreach(RoleFire rf in _roleBoxes){
				if(rf.NrTasks > 0){
					// Each visible box stretches from its top to the bottom of the control, minus
					// any scroll-bar space.
					rf.Height = this.Height - rf.Top - horScrollSpace;
				}
			}
		}
		//-------------------------------------------
		private void roleFireSelect_VisibleChanged(object sender, System.EventArgs e)
		{
			if(Visible)
				updateRoleBoxes();
		}
		//-------------------------------------------
		private void roleFireSelect_Load(object sender, System.EventArgs e)
		{
			updateRoleBoxes();
		}
		//-------------------------------------------
		private void roleFireSelect_SizeChanged(object sender, System.EventArgs e)
		{
			placeRoleBoxes();
		}
		//-------------------------------------------
	}
	//-------------------------------------------
	//-------------------------------------------
	//-------------------------------------------
	public class RoleFire : System.Windows.Forms.UserControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		private System.Windows.Forms.GroupBox gbRole;
		private System.Windows.Forms.ListBox lbTasks;
		private TasksProvider _tasksProvider;
		private Consumer _consumer;
		/// <summary>
		/// A null role shows an empty title and is passed as null to both the task provider and the
		/// consumer.
		/// </summary>
		private PNMLRole _role;
		private int _nrTasks;
		//-------------------------------------------
		public RoleFire()
		{
			InitializeComponent();
		}
		//-------------------------------------------
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null ) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.lbTasks = new System.Windows.Forms.ListBox();
			this.lbTasks.SelectedValueChanged += new System.EventHandler(lbTasks_SelectedValueChanged);
			this.gbRole = new System.Windows.Forms.GroupBox();
			this.gbRole.SuspendLayout();
			this.SuspendLayout();
			// 
			// gbRole
			// 
			this.gbRole.Controls.Add(this.lbTasks);
			this.gbRole.Dock = System.Windows.Forms.DockStyle.Fill;
			this.gbRole.Location = new System.Drawing.Point(0, 0);
			this.gbRole.Name = "gbRole";
			this.gbRole.Size = new System.Drawing.Size(128, 128);
			this.gbRole.TabIndex = 0;
			this.gbRole.TabStop = false;
			this.gbRole.Text = "a role";
			// 
			// lbTasks
			// 
			this.lbTasks.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lbTasks.Location = new System.Drawing.Point(3, 16);
			this.lbTasks.Name = "lbTasks";
			this.lbTasks.Size = new System.Drawing.Size(122, 108);
			this.lbTasks.TabIndex = 0;
			// 
			// RoleFire
			// 
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.gbRole);
			this.Cursor = System.Windows.Forms.Cursors.Hand;
			this.Name = "RoleFire";
			this.Size = new System.Drawing.Size(128, 128);
			this.gbRole.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		//-------------------------------------------
		public void SetTasksProvider(TasksProvider tp)
		{
			_tasksProvider = tp;
		}
		public void SetConsumer(Consumer c)
		{
			_consumer = c;
		}
		//-------------------------------------------
		PNMLRole role {
			get {return _role;}
		}
		public void SetRole(PNMLRole newRole)
		{
			_role = newRole;
			if(newRole == null)
				gbRole.Text = "";
			else
				gbRole.Text = newRole.Name;
		}
		public void UpdateContent()
		{
			lbTasks.BeginUpdate();
			lbTasks.Items.Clear();
			if(_tasksProvider != null)
				foreach(PNMLTask task in _tasksProvider(role))
					lbTasks.Items.Add(task);
			lbTasks.EndUpdate();
			// A box with no tasks hides itself. NrTasks lets placeRoleBoxes skip it.
			Visible = lbTasks.Items.Count > 0;
			_nrTasks = lbTasks.Items.Count;
		}
		internal int NrTasks {get{return _nrTasks;}}
		//-------------------------------------------
		private void lbTasks_SelectedValueChanged(object sender, System.EventArgs e)
		{
			// Fires only for exactly one selected item. Clearing the list in UpdateContent leaves
			// nothing selected, so that change is ignored here.
			if(lbTasks.SelectedItems.Count != 1) return;
			if(_consumer == null) return;
			PNMLTask pt = (PNMLTask) lbTasks.SelectedItem;
			// Fires the selected task's transition and token case under this box's role.
			_consumer(pt.Transition, pt.TokenCase, role);
		}
	}
}
