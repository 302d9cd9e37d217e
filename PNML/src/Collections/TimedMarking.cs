/*
 * Declares contracts for timed transition markings, where jobs are attached to transitions at
 * production times. They are queried through a read-only interface and changed through a
 * write-only one, and a combined interface joins the two. Production times are exposed as doubles
 * through a small enumerable and enumerator pair. Because GetEnumerator returns a type with
 * Current and MoveNext, foreach can iterate these times without the non-generic collection
 * interfaces.
 */
using PNML;

namespace PNML.Collections
  {
  public interface IPNMLTimeEnumerator
    { double Current { get; }
      bool MoveNext();
      void Reset();
    }
  public interface IPNMLTimeEnumerable
    { IPNMLTimeEnumerator GetEnumerator();
    }

  /// <summary>
  /// Read side: jobs can be looked up by transition, by time, or by token case, and the marking can
  /// be cloned into another document.
  /// </summary>
  public interface IPNMLTimedTransitionMarkingRO
    { IPNMLTimeEnumerable ProductionTimes { get;}
      IPNMLTimeEnumerable ProductionTimesFor(PNMLTransition trans);
      double NextProductionTime { get;}
      double NextProductionTimeFor(PNMLTransition trans);
      bool HasJobs(PNMLTransition trans);
      IPNMLEnumerable<PNMLTransition> TransitionsWithJobs { get;}
      int Count(PNMLTransition trans);
      IPNMLEnumerable<PNMLJob> PendingJobsFor(double time,PNMLTransition trans);

      /// <summary>
      /// A next job.
      /// </summary>
      PNMLJob SomeNextJobFor(PNMLTransition trans);

      /// <summary>
      /// Any next job.
      /// </summary>
      PNMLJob AnyNextJobFor(PNMLTransition trans,PNMLUtilities.IUniform01RandomGenerator gen);
      PNMLJob SomeJobFor(PNMLCase tokenCase);
      bool HasNoJobs { get;}
      IPNMLEnumerable<PNMLTransition> TransitionsToProduceNext { get;}
      IMap2Double AllocatedRoleTime(double now);
      bool ActorIsAvailable(IPNMLActor actor);
      IPNMLTimedTransitionMarking CloneTo(PNMLDocument doc);
    }



  /// <summary>
  /// Write side: it adds a job for a transition at a given time, removes one matching job, clears a
  /// single transition, and also supports recursive clearing.
  /// </summary>
  public interface IPNMLTimedTransitionMarkingWO : IRecursivelyClearable
    { void Add(PNMLTransition trans,double time,PNMLJob job);

      /// <summary>
      /// Removes one best candidate match.
      /// </summary>
      PNMLJob RemoveSomeMatchIfNext(PNMLTransition trans,IPNMLJobSpec jobSpec);
      void Clear(PNMLTransition trans);
    }

  public interface IPNMLTimedTransitionMarking : IPNMLTimedTransitionMarkingRO, IPNMLTimedTransitionMarkingWO
    {
    }
  }
