/*
 * Models a document role with a unique name, a list of actors, and a lazily built list of the
 * transitions that accept it. AddTransition and RemoveTransition update both the role and the
 * transition, and deleting the role unlinks every transition. CopyToUsing maps a role into another
 * document by reusing a role with the same name or creating one with the same actor names.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using PNML.Collections;
using PNMLUtilities;

namespace PNML
{
  public class PNMLRole : PNMLElement
  {
    public override string kind
    {
      get
      {
        return "role";
      }
    }
	public override string IdPrefix
	{
		get { return "rl"; }
	}

	public override bool HasPosition { get { return false; } }

	//sets the name of the role to guarantee uniqueness w. r. t. existing roles
	private string uniqueNonEmpty(string name)
	{
		// Checks against the names of every role currently listed in Document.Roles.
		StringCollection used = new System.Collections.Specialized.StringCollection();


		foreach (PNMLRole role in Document.Roles)
		{
			used.Add(role.Name);
		}

		return PNMLRole.UniqueNonEmptyAmong(name, used);
	}

	public override IPNMLsRO<PNMLElement> ConnectedElements
	{
		get
		{
			return new PNMLs<PNMLElement>();
		}
	}

	public static string UniqueNonEmptyAmong(string str, StringCollection list)
	{
		// The prefix is the string with its trailing digits stripped, so a clash on "clerk2"
		// retries "clerk" plus the next number from a new IdFactory. The scan restarts after each
		// rename until no non-null entry equals the candidate. A digits-only name uses prefix "r",
		// and an empty name first becomes "r".
		string prefix = str.TrimEnd("0123456789".ToCharArray());
		if (prefix == "")
		{
			prefix = "r";
			if (str == "")
				str = "r";
		}

		IdFactory idFactory = new IdFactory();
		for (bool ok = false; !ok; ) 
		{
			ok = true;
			foreach (object obj in list)
			{
				if (obj != null && obj.ToString() == str)
				{
					str = prefix + idFactory.NextId.ToString();
					ok = false;
					break;
				}
			}
		}
		return str;
	}

	internal PNMLRole(string name, PNMLDocument parent)
	  : base(parent)
	{
		Name = uniqueNonEmpty(name);
		Deleting += new DeletingEventHandler(onDelete);
	}

	public PNMLRole(string name, PNMLDocument parent, string id)
	  : base(parent, id)
	{
		Name = uniqueNonEmpty(name);
		Deleting += new DeletingEventHandler(onDelete);
	}

	/// <summary>
	/// Unsubscribes first, then iterates over a clone because RemoveTransition edits the list being
	/// walked; reading Transitions here builds the list if it does not exist yet.
	/// </summary>
	private void onDelete(IDeletable d)
	{
		Deleting -= new DeletingEventHandler(onDelete);
		foreach(PNMLTransition trans in Transitions.Clone())
				RemoveTransition(trans);
	}
	
	private PNMLs<PNMLTransition> _transitions = null;
	/// <summary>
	/// Built on first read from every transition whose PossibleRoles contains this role, then
	/// cached and updated only through AddTransition and RemoveTransition.
	/// </summary>
	public IPNMLsCountableRO<PNMLTransition> Transitions
	{
		get
		{
			if (_transitions != null)
				return _transitions;

			_transitions = new PNMLs<PNMLTransition>();

			foreach (PNMLTransition trans in Document.AllTransitions())
                if(trans.PossibleRoles.Contains(this))
                    _transitions.Add(trans);

			return _transitions;
		}

	}
	public void AddTransition(PNMLTransition trans)
	{
		// Does nothing until Transitions has been read once; the Contains check means a repeated
		// call adds nothing and does not call trans.AddRole again.
		if(_transitions == null)
			return;
			
		if(! _transitions.Contains(trans))
		{
			_transitions.Add(trans);
			trans.AddRole(this);
		}
	}

	public void RemoveTransition(PNMLTransition trans)
	{
		if(_transitions == null)
			return;
		
		if(_transitions.Contains(trans))
		{
			_transitions.Remove(trans);	
			trans.RemoveRole(this);		
			
		}
	}

	public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement, PNMLElement> old2new)
	{
		
		if (old2new.Of(this) != null || old2new.Original(this) != null)
			return;

		// Within one document roles are shared, so the role maps to itself.
		if(Document == net.Document)
		{
				old2new.SetOf(this,this);
				return;
		}
	 
		// A role with the same name in the target document is reused as it is, keeping its own
		// actors; only a newly created role gets this role's actor names.
		PNMLRole xRole = net.Document.ExistingRoleNamed(Name);

		if (xRole == null)
		{
			xRole = new PNMLRole(this.Name, net.Document);

			foreach (IPNMLActor actor in _actors)
			{
			  xRole.AddActor(actor.Name);
			}
		}
		old2new.SetOf(this, xRole);
	}

	public override void Accept(IVisitEPNML visitor)
	{
	  visitor.visitRole(this);
	}
	#region Role actor stuff 

	private readonly IList _actors = new ArrayList();

	public override Point Center
	{
	  get { return Point.Empty; }
	  set {}
	}

	public int Count
	{
	  get { return _actors.Count; }
	  // Negative values are ignored. A smaller value drops actors from the end and a larger one
	  // appends actors with empty names, so setting 2 on three actors removes the third.
	  set
	  {
		if (value < 0)
		  return;

		while(value < Count)
		  _actors.RemoveAt(_actors.Count-1);

		while(value > Count)
		  AddActor("");
		}
	  }

	//model specific part of methods to add or remove actorrefs or actors from a role

	public void AddActor(string name)
	{
	  _actors.Add(new PNMLActor(this, name));
	}

	public IPNMLActorEnumerable Actors
	{
	  get
	  {
		return new PNMLRoleActorEnumerable(this);
	  }
	}

	#region Actor-enumerator implementation stuff

	private class PNMLRoleActorEnumerable : IPNMLActorEnumerable
	{
	  private readonly PNMLRole _role;

	  public PNMLRoleActorEnumerable(PNMLRole role)
	  {
		_role = role;
	  }
	  #region Implementation of IPNMLActorEnumerable

	  public IPNMLActorEnumerator GetEnumerator()
	  {
		return new PNMLRoleActorEnumerator(_role);
	  }
	  #endregion
	}

	private class PNMLRoleActorEnumerator : IPNMLActorEnumerator
	{
	  private readonly IEnumerator _uEnumerator;

	  public PNMLRoleActorEnumerator(PNMLRole role)
	  {
		_uEnumerator = role._actors.GetEnumerator();
	  }

	  #region Implementation of IPNMLActorEnumerator

	  public IPNMLActor Current
	  {
		get { return (IPNMLActor) _uEnumerator.Current; }
	  }

	  public bool MoveNext()
	  {
		return _uEnumerator.MoveNext();
	  }

	  public void Reset()
	  {
		_uEnumerator.Reset();
	  }

	  #endregion
	}
	#endregion

	#region Sub-class Actor

	private class PNMLActor : IPNMLActor
	{
	  private readonly PNMLRole _role;
	  private readonly string _name;

	  public PNMLRole Role
	  {
		get { return _role; }
	  }

	  public string Name
	  {
		get { return _name; }
	  }

	  public PNMLActor(PNMLRole role, string name)
	  {
		_role = role;
		_name = name;
	  }
	  #region Overrides

	  public IPNMLActor CloneTo(PNMLDocument doc)
	  {

		PNMLRole role;
		// Finds the role with the same id in doc and treats a lookup exception as not found. It
		// then returns the actor at this actor's position in that role, so the second actor maps
		// to the second one. Returns null if the role is missing or has too few actors.
		try
		{
		  role = doc.NetElementByID(Role.Id) as PNMLRole;
		}
		catch (Exception)
		{
		  role = null;
		}
		if (role == null) return null;

		int indx = 0;
		foreach(IPNMLActor act in Role.Actors)
		{
		  if (act == this) break;
		  indx++;
		}

		foreach (IPNMLActor actor in role.Actors)
		{
		  if (indx-- == 0)
			return actor;
		}
		return null;
	  }
	  #endregion
	}
	#endregion
	#endregion
  }
}
