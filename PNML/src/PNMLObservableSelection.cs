/*
 * Extends PNMLSelection so that listeners hear about every Add, Remove and Clear. The matching
 * Adding, Removing or Clearing handler runs before the base class changes membership, and Changed
 * runs afterwards, so the first three see the old contents and Changed sees the new ones. Each
 * event is raised only when at least one handler is attached.
 */
using System.Collections.Generic;
using PNML.Collections;

namespace PNML
{
    public class PNMLObservableSelection : PNMLSelection
    {
        public delegate void AddingEventHandler(PNMLElement elem);
        /// <summary>
        /// Backing delegate for the explicit Adding accessors; it stays null until a handler is
        /// added, which is why every raise is guarded by a null check.
        /// </summary>
        private AddingEventHandler AddingEvent;

        public delegate void RemovingEventHandler(PNMLElement elem);
        private RemovingEventHandler RemovingEvent;

        public delegate void ClearingEventHandler(IPNMLEnumerable<PNMLElement> all);
        private ClearingEventHandler ClearingEvent;

        public delegate void ChangedEventHandler();
        private ChangedEventHandler ChangedEvent;


        public event AddingEventHandler Adding
        {
            add
            {
                AddingEvent += value;
            }
            remove
            {
                AddingEvent -= value;
            }
        }


        public event RemovingEventHandler Removing
        {
            add
            {
                RemovingEvent += value;
            }
            remove
            {
                RemovingEvent -= value;
            }
        }
        public event ClearingEventHandler Clearing
        {
            add
            {
                ClearingEvent += value;
            }
            remove
            {
                ClearingEvent -= value;
            }
        }
        public event ChangedEventHandler Changed
        {
            add
            {
                ChangedEvent += value;
            }
            remove
            {
                ChangedEvent -= value;
            }
        }

        public PNMLObservableSelection(IPNMLNet net)
            : base(net)
        {
        }

        /// <summary>
        /// Adding and Changed fire on every call, even one that leaves membership unchanged,
        /// because nothing here checks whether elem is already present.
        /// </summary>
        public override void Add(PNMLElement elem)
        {
            if (AddingEvent != null)
                AddingEvent(elem);
            base.Add(elem);
            if (ChangedEvent != null)
                ChangedEvent();
        }
        public override void Remove(PNMLElement elem)
        {
            if (RemovingEvent != null)
                RemovingEvent(elem);
            base.Remove(elem);
            if (ChangedEvent != null)
                ChangedEvent();
        }
        public override void Clear()
        {
            // The handler receives this selection itself, so it sees the full contents just before
            // they are removed.
            if (ClearingEvent != null)
                ClearingEvent(this);
            base.Clear();
            if (ChangedEvent != null)
                ChangedEvent();
        }
    }
}
