/*
 * Keeps transitions' pending jobs grouped by the time at which they will be produced, in a
 * SortedList keyed by double time whose values are PNMLTransitionMarking slots. Adding creates a
 * slot on demand; removing the last job from a slot through RemoveSomeMatchIfNext or Clear drops
 * it, and NextProductionTime skips over any slot that is empty anyway. Queries for the next job
 * all start from the earliest slot with jobs, and time enumerators walk the keys in ascending
 * order, optionally only those holding jobs for one transition. A set of busy actors is cached
 * lazily and kept in step by Add and RemoveSomeMatchIfNext until a clear discards it.
 */
using System;
using PNML.Collections;
using PNMLUtilities;

namespace PNML
{
    namespace Collections
    {
        public sealed class PNMLTimedTransitionMarking :
            IPNMLTimedTransitionMarking
        {
            #region Private fields

            /// <summary>
            /// Keys are the double production times, so the key enumerators and DictionaryEntry
            /// loops below see them in ascending order.
            /// </summary>
            private readonly System.Collections.SortedList _transitionMarkingsByTime =
                new System.Collections.SortedList();
            /// <summary>
            /// Shared empty bag that PendingJobsFor returns for times with no slot, so that case
            /// allocates nothing.
            /// </summary>
            private readonly PNMLBag<PNMLJob> _PendingJobsFor_emptyJobBag =
                new PNMLBag<PNMLJob>();  // saves time...
            /// <summary>
            /// Cache of workers that have jobs; null means not built, and ActorIsAvailable builds
            /// it when first needed.
            /// </summary>
            PNMLs<IPNMLActor> _busyActors;

            #endregion 

            /// <summary>
            /// PNMLTimedTransitionMarking container
            /// </summary>
            /// <param name="ttm">time marking</param>
            private class PNMLTransitionMarkingTimeEnumerable : IPNMLTimeEnumerable
            {
                private readonly PNMLTimedTransitionMarking _ttm;
                private readonly PNMLTransition _trans;

                /// <summary>
                /// Without a transition, every production time is enumerated.
                /// </summary>
                public PNMLTransitionMarkingTimeEnumerable(PNMLTimedTransitionMarking ttm)
                {
                    _ttm = ttm;
                }

                /// <summary>
                /// This enumerates only the production times at which the given transition has
                /// jobs.
                /// </summary>
                public PNMLTransitionMarkingTimeEnumerable(
                    PNMLTimedTransitionMarking ttm, PNMLTransition trans)
                {
                    _ttm = ttm;
                    _trans = trans;
                }

                #region IPNMLTimeEnumerable Members

                public PNML.Collections.IPNMLTimeEnumerator GetEnumerator()
                {
                    return new PNMLTimeEnumerator(_ttm, _trans);
                }

                #endregion
                /// <summary>
                /// PNMLTimeEnumerator.
                /// </summary>
                private class PNMLTimeEnumerator : IPNMLTimeEnumerator
                {
                    private readonly System.Collections.IEnumerator _timeEnumerator;
                    private readonly PNMLTimedTransitionMarking _ttm;
                    private readonly PNMLTransition _trans;

                    public PNMLTimeEnumerator(PNMLTimedTransitionMarking ttm, PNMLTransition trans)
                    {
                        // Runs over the live keys; changing the marking while enumerating
                        // invalidates the underlying SortedList enumerator.
                        _timeEnumerator = ttm._transitionMarkingsByTime.Keys.GetEnumerator();
                        _ttm = ttm;
                        _trans = trans;
                    }

                    #region IPNMLTimeEnumerator Members
                    /// <summary>
                    /// current time.
                    /// </summary>
                    public double Current
                    {
                        get { return (double)_timeEnumerator.Current; }
                    }

                    #endregion

                    #region IEnumerator Members

                    /// <summary>
                    /// whether moved ahead by one time slider.
                    /// </summary>
                    /// <returns>whether moved ahead</returns>
                    public bool MoveNext()
                    {
                        // Advances past times whose slot has no job for the given transition; with
                        // no transition, the next key is taken as is. Example: keys 1.0, 2.0 and
                        // 4.0 with jobs for the transition only at 4.0 give a single step, landing
                        // on 4.0.
                        while (_timeEnumerator.MoveNext())
                        {
                            if (_trans == null ||
                                _ttm.item((double)_timeEnumerator.Current).SomeJobFor(_trans) != null)
                                return true;
                        }
                        return false;
                    }
                    /// <summary>
                    /// Reset of time enumerator.
                    /// </summary>
                    public void Reset()
                    {
                        _timeEnumerator.Reset();
                    }

                    #endregion
                }
            }

            private interface IPNMLTransitionMarkingEnumerable
            {
                IPNMLTransitionMarkingEnumerator GetEnumerator();
            }

            private interface IPNMLTransitionMarkingEnumerator
            {
                PNMLTransitionMarking Current { get; }
                bool MoveNext();
                void Reset();
            }

            #region IPNMLTimedTransitionMarking Members

            /// <summary>
            /// Clone the PNMLTimedTransitionMarking.
            /// </summary>
            /// <param name="doc">PNMLDocument of the document.</param>
            /// <returns>cloned PNMLTimedTransitionMarking.</returns>
            public IPNMLTimedTransitionMarking CloneTo(PNMLDocument doc)
            {
                // The copy is filled through Add, so its busy-actor cache starts unbuilt.
                IPNMLTimedTransitionMarking result = new PNMLTimedTransitionMarking();
                foreach (double t in ProductionTimes)
                {
                    foreach (PNMLTransition trans in item(t))
                    {
                        // Transitions are matched to the target document by Id; jobs of a
                        // transition with no matching transition there are left out.
                        PNMLElement elm = doc.NetElementByID(trans.Id);
                        if (elm != null && elm is PNMLTransition)
                        {
                            PNMLTransition transCopy = (PNMLTransition)elm;
                            foreach (PNMLJob job in PendingJobsFor(t, trans))
                            {
                                result.Add(transCopy, t, job.CloneTo(doc));
                            }
                        }
                    }
                }
                return result;
            }

            public bool HasNoJobs
            {
                // Infinity marks the absence of jobs; NextProductionTime returns it when no slot
                // holds a job.
                get { return NextProductionTime == double.PositiveInfinity; }
            }

            public double NextProductionTime
            {
                get
                {
                    // SortedList is guaranteed sorted in ascending order of time:
                    foreach (System.Collections.DictionaryEntry e in _transitionMarkingsByTime)
                    {
                        double t = (double)e.Key;
                        // Empty slots are passed over, so the earliest time with at least one job
                        // wins. Example: slots at 3.0 (empty) and 5.0 (one job) give 5.0.
                        if (!item(t).HasNoJobs)
                            return t;
                    }
                    return double.PositiveInfinity;
                }
            }

            public double NextProductionTimeFor(PNMLTransition trans)
            {
                // Ascending enumeration makes the first time that holds a job for the transition
                // its earliest one.
                foreach (double t in ProductionTimes)
                {
                    if (item(t).SomeJobFor(trans) != null)
                        return t;
                }
                // empty enumeration, or this trans doesn't have any jobs
                return double.PositiveInfinity;
            }

            public IPNMLTimeEnumerable ProductionTimes
            {
                get { return new PNMLTransitionMarkingTimeEnumerable(this); }
            }
 
            public IPNMLTimeEnumerable ProductionTimesFor(PNMLTransition trans)
            {
                return new PNMLTransitionMarkingTimeEnumerable(this, trans);
            }

            private PNMLTransitionMarking item(double time)
            {
                return (PNMLTransitionMarking)_transitionMarkingsByTime[time];
            }

            private PNMLTransitionMarking itemToAdd(double time)
            {
                // The SortedList indexer yields null for a missing key, so a slot is created and
                // stored only on first use.
                PNMLTransitionMarking result = item(time);
                if (result == null)
                {
                    result = new PNMLTransitionMarking();
                    _transitionMarkingsByTime.Add(time, result);
                }
                return result;
            }

            public IPNMLEnumerable<PNMLTransition> TransitionsWithJobs
            {
                get
                {
                    // Gathers the transitions of every slot into a fresh collection.
                    PNMLs<PNMLTransition> result = new PNMLs<PNMLTransition>();
                    foreach (PNMLTransitionMarking transitionMarking in _transitionMarkingsByTime.Values)
                    {
                        foreach (PNMLTransition t in transitionMarking)
                        {
                            result.Add(t);
                        }
                    }
                    return result;
                }
            }

            public bool HasJobs(PNMLTransition trans)
            {
                foreach (PNMLTransitionMarking t in _transitionMarkingsByTime.Values)
                {
                    foreach (PNMLTransition u in t)
                    {
                        if (u.Equals(trans))
                            return true;
                    }
                }
                return false;
            }

            public int Count(PNMLTransition trans)
            {
                int n = 0;
                // Totals the transition's jobs over all slots. Example: two jobs at 3.0 and one at
                // 5.0 give 3.
                foreach (System.Collections.DictionaryEntry entry in _transitionMarkingsByTime)
                {
                    // SortedList guarantees ascending order of time
                    n += ((PNMLTransitionMarking)entry.Value).Count(trans);
                }
                return n;
            }
            /// <summary>
            /// Adds a job of a transition to be produced at the given time.
            /// </summary>
            /// <param name="job">PNMLJob</param>
            public void Add(PNMLTransition trans, double time, PNMLJob job)
            {
                itemToAdd(time).Add(trans, job);
                // Keeps the busy-actor cache current, but only when it has already been built.
                if (_busyActors != null && job.Worker != null)
                    _busyActors.Add(job.Worker);
            }

            public PNMLJob RemoveSomeMatchIfNext(PNMLTransition trans, IPNMLJobSpec jobSpec)
            {
                // Only the earliest slot with jobs is searched; with no jobs the time is infinity,
                // no slot exists there and null comes back.
                double time = NextProductionTime;
                PNMLTransitionMarking mark = item(time);
                if (mark == null) return null;
                PNMLJob result = mark.RemoveSomeMatch(trans, jobSpec);
                // Without a match nothing was removed, so null is returned.
                if (result == null) return null;
                // The removed job's worker is taken out of the cache, and its slot is dropped once
                // it is empty.
                if (result.Worker != null && _busyActors != null)
                    _busyActors.Remove(result.Worker);
                if (mark.HasNoJobs)
                    _transitionMarkingsByTime.Remove(time);
                return result;
            }

            /// <summary>
            ///  Recursive clear
            /// </summary>
            public void RecursivelyClear()
            {
                foreach (PNMLTransitionMarking tm in _transitionMarkingsByTime.Values)
                {
                    tm.RecursivelyClear();
                }
                _transitionMarkingsByTime.Clear();
                // Dropping the cache makes ActorIsAvailable rebuild it from whatever jobs remain.
                _busyActors = null;
            }

            public void Clear(PNMLTransition trans)
            {
                System.Collections.ArrayList toRemove = new System.Collections.ArrayList();
                foreach (double o in ProductionTimes)
                {
                    double time = (double)o;
                    PNMLTransitionMarking mark = item(time);
                    if (mark == null) return;
                    mark.Clear(trans);
                    // Emptied times are collected first and removed after the loop, since removing
                    // keys while enumerating the SortedList would invalidate its enumerator.
                    if (mark.HasNoJobs)
                    {
                        toRemove.Add(time);
                    }
                }
                foreach (double o in toRemove)
                {
                    double time = (double)o;
                    _transitionMarkingsByTime.Remove(time);
                }
                // The cache is discarded because the workers of the cleared jobs may still be in
                // it.
                _busyActors = null;
            }
            /// <summary>
            /// Allocate the role time according to the simulation time.
            /// </summary>
            /// <param name="now">simulation time.</param>
            public IMap2Double AllocatedRoleTime(double now)
            {
                IMap2Double result = new Map2Double(0);
                foreach (double jobProductionTime in ProductionTimes)
                {
                    foreach (PNMLTransition t in item(jobProductionTime))
                    {
                        foreach (PNMLJob job in item(jobProductionTime).JobsFor(t))
                        {
                            // Each job adds the time still left until its production to its
                            // worker's role. Example: now 2.0 and jobs for one role at 5.0 and 7.0
                            // give 3.0 + 5.0 = 8.0.
                            if (job.Worker != null && job.Worker.Role != null)
                                result[job.Worker.Role] += (jobProductionTime - now);
                        }
                    }
                }
                return result;
            }

            public bool ActorIsAvailable(IPNMLActor actor)
            {
                if (_busyActors == null)
                {
                    // With no next job the actor counts as available, and the cache is not built.
                    PNMLJob firstJobToDo = SomeNextJob;
                    if (firstJobToDo == null)
                        return true;
                    // Builds the cache from the workers of every job at every time.
                    _busyActors = new PNMLs<IPNMLActor>();
                    foreach (double t in ProductionTimes)
                    {
                        PNMLTransitionMarking trans = item(t);
                        foreach (PNMLTransition p in trans)
                        {
                            foreach (PNMLJob job in trans.JobsFor(p))
                            {
                                _busyActors.Add(job.Worker);
                            }
                        }
                    }
                }
                return !_busyActors.Contains(actor);
            }

            public PNMLJob AnyNextJobFor(PNMLTransition trans, IUniform01RandomGenerator gen)
            {
                // Looks only at the earliest slot with jobs; the choice among that slot's jobs for
                // the transition is delegated along with the generator.
                PNMLTransitionMarking mark = item(NextProductionTime);
                if (mark == null)
                    return null;
                return mark.AnyJobFor(trans, gen);
            }

            public PNMLJob SomeJobFor(PNMLCase tokenCase)
            {
                // Returns the job for the case from the earliest time that has one.
                foreach (double t in ProductionTimes)
                {
                    PNMLJob result = item(t).SomeJobFor(tokenCase);
                    if (result != null)
                        return result;
                }
                return null;
            }

            public IPNMLEnumerable<PNMLJob> PendingJobsFor(double time, PNMLTransition trans)
            {
                PNMLTransitionMarking mark = item(time);
                if (mark != null)
                    return mark.JobsFor(trans);
                return _PendingJobsFor_emptyJobBag;
            }

            public PNMLJob SomeNextJobFor(PNMLTransition trans)
            {
                if (HasNoJobs) return null;
                double inProductionTime = NextProductionTime;
                // A job is returned only when the transition's own earliest time equals the
                // overall next time. Example: next time 3.0 but the transition's first job at 5.0
                // gives null.
                if (inProductionTime == NextProductionTimeFor(trans))
                    return item(inProductionTime).SomeJobFor(trans);
                return null;
            }

            private PNMLJob SomeNextJob
            {
                get
                {
                    // Only the first transition due next is tried, and its result is returned as
                    // is.
                    foreach (PNMLTransition t in TransitionsToProduceNext)
                    {
                        return SomeNextJobFor(t);
                    }
                    return null;
                }
            }

            public IPNMLEnumerable<PNMLTransition> TransitionsToProduceNext
            {
                get
                {
                    // An empty collection is returned when nothing is scheduled, since no slot
                    // exists at infinity.
                    PNMLTransitionMarking mark = item(NextProductionTime);
                    if (mark == null)
                        return new PNMLs<PNMLTransition>();
                    return mark;
                }
            }

            #endregion
        }
    }
}
