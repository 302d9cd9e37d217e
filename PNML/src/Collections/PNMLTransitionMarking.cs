/*
 * Records a bag of pending jobs for each transition, in a Hashtable keyed by transition. A bag is
 * created on the first Add for its transition, and its entry is dropped when RemoveSomeMatch
 * empties it or Clear(trans) is called. Enumeration yields only transitions whose bag is
 * non-empty, and queries treat a missing entry as zero jobs.
 */
using System.Collections;
using System.Collections.Generic;
using PNMLUtilities;

namespace PNML.Collections
{
	public class PNMLTransitionMarking : IPNMLEnumerable<PNMLTransition>, IRecursivelyClearable
	{
    #region Enumerations

    /// <summary>
    /// Skips entries whose bag is empty, so Current is valid only after MoveNext has returned true;
    /// changing the marking while it walks the Hashtable makes the next MoveNext throw.
    /// </summary>
    private class PNMLTransitionWithNonemptyMarkingEnumerator : IPNMLEnumerator<PNMLTransition>
    {
      private readonly PNMLTransitionMarking _tm;
      private readonly IEnumerator _tEnumerator;

      public PNMLTransitionWithNonemptyMarkingEnumerator(PNMLTransitionMarking tm)
      {
        _tm = tm;
        _tEnumerator = _tm._trans2jobs.GetEnumerator();
      }

      public PNMLTransition Current
      {
        get
        {
          return (PNMLTransition)
            ((DictionaryEntry)_tEnumerator.Current).Key;
        }
      }

      public bool MoveNext()
      {
        while (_tEnumerator.MoveNext())
        {
          if (!((PNMLBag<PNMLJob>)(((DictionaryEntry)_tEnumerator.Current).Value)).IsEmpty)
            return true;
        }
        return false;
      }

      public void Reset()
      {
        _tEnumerator.Reset();
      }
    }

    #endregion 

	#region Instance variables
	private readonly Hashtable _trans2jobs = new Hashtable();
	#endregion


	#region Server _getter

	/// <summary>
	/// Returns null rather than an empty bag when the transition has no entry, which lets callers
	/// tell an absent entry from an empty one.
	/// </summary>
	private IPNMLBag<PNMLJob> this[PNMLTransition trans]
	{
		get { return _trans2jobs.Contains(trans) ? (IPNMLBag<PNMLJob>)_trans2jobs[trans] : null; }
	}

	private IPNMLBag<PNMLJob> itemToAdd(PNMLTransition trans)
	{
		IPNMLBag<PNMLJob> bag = this[trans];
		if(bag == null)
		{
			bag = new PNMLBag<PNMLJob>();
			_trans2jobs.Add(trans, bag);
		}

		return bag;
	}
	#endregion

	public IPNMLBag<PNMLJob> JobsFor(PNMLTransition trans)
	{
		IPNMLBag<PNMLJob> bag = this[trans];
		// The empty bag returned for a missing transition is never stored, so adding jobs to it
		// leaves the marking unchanged.
		return (bag == null) ? new PNMLBag<PNMLJob>() : this[trans];
	}

	public int Count(PNMLTransition trans)
	{
		IPNMLBag<PNMLJob> bag = this[trans];
		return (bag == null) ?  0 : bag.TotalCount;
	}

	public bool HasNoJobs
	{
		get
		{
			// The enumeration skips empty bags, so this is false exactly when some transition
			// holds at least one job.
			foreach (PNMLTransition trans in this)
			{
				if (this[trans] != null)
					return false;
			}
			return true;
		}
	}
	public PNMLJob SomeJobFor(PNMLTransition trans)
	{
			foreach (PNMLJob job in this.JobsFor(trans))
			{
				return job;
			}
			return null;
	}

	public PNMLJob AnyJobFor(PNMLTransition trans,  IUniform01RandomGenerator gen)
	{
		IPNMLBag<PNMLJob> bag = this[trans];
		return (bag == null) ? null : bag.Any(gen);
	}

	/// <summary>
	/// Scans transitions in Hashtable order and returns the first job whose work has this case,
	/// compared with ==.
	/// </summary>
	public PNMLJob SomeJobFor(PNMLCase tokenCase)
	{
		foreach (PNMLTransition trans in this)
		{
			foreach (PNMLJob job in this.JobsFor(trans))
			{
				if (job.Work.tokenCase == tokenCase)
					return job;
			}
		}
		return null;
	}


	public virtual void Add(PNMLTransition trans, PNMLJob job)
	{
		itemToAdd(trans).Add(job);
	}

	// due to the diversity of matching criteria needs of subclasses
	// it is not possible nor expedient to forcibly move matching objects
	// to the front of an iterator, which could then be done in a transparent
	// way.
	public virtual PNMLJob RemoveSomeMatch(PNMLTransition trans, IPNMLJobSpec jobSpec)
	{
		// Takes the first job in bag order that jobSpec accepts, or returns null when the
		// transition has no bag or nothing matches.
		IPNMLBag<PNMLJob> jobs = this[trans];

		if(jobs == null)
			return null;

		PNMLJob res = null;
		foreach(PNMLJob job in jobs)
		{
			if(jobSpec.Matches(job))
			{
				res = job;
				break;
			}
		}

		jobs.Remove(res);

		// Dropping an emptied bag keeps empty entries out of the table, so later lookups for this
		// transition return null.
		if(jobs.IsEmpty)
			_trans2jobs.Remove(trans);

		return res;
	}

  #region Implementation of IRecursivelyClearable

  public void RecursivelyClear()
  {
    foreach(IPNMLBag<PNMLJob> jobs in _trans2jobs.Values)
      jobs.Clear();
    _trans2jobs.Clear();
  }
  #endregion

  public void Clear(PNMLTransition trans)
	{
		if(this[trans] == null) return;
		
		this[trans].Clear();

		_trans2jobs.Remove(trans);
	}

    /// <summary>
    /// Transitions with no transition of the same id in doc are skipped along with their jobs;
    /// every other job is cloned into doc and so gets a new id.
    /// </summary>
    public PNMLTransitionMarking CloneTo(PNMLDocument doc)
	{
		var res = new PNMLTransitionMarking();
		foreach (PNMLTransition trans in this)
		{
			PNMLElement copy = doc.NetElementByID(trans.Id);

			if(copy == null || ! (copy is PNMLTransition)) continue;

			foreach(PNMLJob job in this[trans])
			{
				res.Add((PNMLTransition)copy, job.CloneTo(doc));
			}
		}
		
		return res;
	}



	public IPNMLEnumerator<PNMLTransition> GetEnumerator()
	{
		return new PNMLTransitionWithNonemptyMarkingEnumerator(this);
	}
	}
}
