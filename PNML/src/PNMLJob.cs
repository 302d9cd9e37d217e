/*
 * Describes one unit of work: a token content, the actor doing it and a processing time. Its id
 * comes from an IdFactory shared by all jobs. Equals and GetHashCode use only that id, while
 * Matches compares the worker and the work content, so a job spec can find a job equal in content
 * without it being the same job.
 */
using System;
using PNMLUtilities;

namespace PNML
{
	public class PNMLJob : IPNMLJobSpec
	{
		#region Instance variables
		private readonly PNMLTokenContent _work;
		private readonly IPNMLActor _worker;
    private readonly double _processingTime;
	private readonly long _id;

	private static readonly IdFactory _idGen = new IdFactory();


	#endregion

	#region Properties
	public PNMLTokenContent Work { get { return _work; } }
	public IPNMLActor Worker{ get { return _worker; } }
    public double ProcessingTime { get { return _processingTime; } }
	public long Id { get { return _id; } }
	#endregion

	public PNMLJob(PNMLTokenContent work, IPNMLActor worker, double processingTime)
    {
		_id = _idGen.NextId;
      _work = work;
      _worker = worker;
      _processingTime = processingTime;
    }

	/// <summary>
	/// The clone gets a fresh id, so it never Equals the original; it shares the same token content
	/// object and maps the worker into doc through its CloneTo.
	/// </summary>
	public PNMLJob CloneTo(PNMLDocument doc)
	{
		PNMLTokenContent content = null;
		if(Work != null)
		{	
			content = Work;
		}

		IPNMLActor actor = null;

		if(Worker != null)
		{
			actor = Worker.CloneTo(doc);
		}

		return new PNMLJob(content, actor, ProcessingTime);
		
	}
	#region Equals for jobs

	public override bool Equals(object obj)
	{	
		if(obj == null) return false;
		if (!( obj is PNMLJob))
			return false;

		return this.EqualsJob((PNMLJob) obj);
	}

	public override int GetHashCode()
	{
		return Id.GetHashCode();
	}

	public bool EqualsJob(PNMLJob job)
	{
		if(job == null) return false;
		return this.Id == job.Id;
	}

	/// <summary>
	/// Workers are compared by reference. Two null works match and a single null work does not;
	/// otherwise the contents must compare as 0, which PNMLTokenContent decides by token case
	/// alone.
	/// </summary>
	public bool Matches(PNMLJob job)
	{
		if(job == null)
			return false;
		
		if(job.Worker != this.Worker)
			return false;

		if(job.Work == null)
			return false || this.Work == null;

		if(this.Work == null)
			return false;
		
		return job.Work.CompareTo(this.Work) == 0;
	}
	#endregion
}
}
