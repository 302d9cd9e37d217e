using System;
using PNMLUtilities;
using System.Collections;
using PNML.Observation;

namespace PNML.Observation
{
    /// <summary>
    /// An observatory (observer:subject::observatory:observable) observing
    /// when <see cref="PNMLObject"/>s are added to <see cref="PNMLDocument"/>s.
    /// </summary>
    public class PNMLObjectAdditionObservatoryPerType
    {
        #region Private fields

        private readonly PNMLDocument _doc;
        private readonly IDictionary _type2obs = new Hashtable();
        private readonly Type Observable_po = typeof(PNMLObject);
        private readonly Type observatoryWithChain_po = typeof(PNMLObject);

        #endregion

        #region Constructors

        public PNMLObjectAdditionObservatoryPerType(PNMLDocument doc, bool includeExistingObjects)
        {
            if (doc == null)
            {
                // With no document given, an empty one is used so that Observable still returns
                // working observables; no event is subscribed.
                _doc = new PNMLDocument();
                // return a valid observable.
                return;
            }
            _doc = doc;
            if (includeExistingObjects)
            {
                // Existing objects are reported before subscribing, so observers can see the
                // current content and then each later addition.
                foreach (PNMLObject o in doc)
                {
                    onAdding(o);
                }
            }
            doc.Adding += new PNMLDocument.AddingEventHandler(onAdding);
        }

        #endregion

        #region Observatory

        /// <summary>
        /// The PNMLObjectObservatory for this type, or null, if not yet created.
        /// </summary>
        /// <param name="t">The <see cref="Type"/> to find an observatory for.</param>
        /// <returns>the PNMLObjectObservatory for this type, or
        /// null, if not yet created.
        /// </returns>
        private IPNMLObjectObservatory observatoryIfAny(Type t)
        {
            if (_type2obs.Contains(t))
                return (PNMLObjectObservatory)_type2obs[t];
            return null;
        }

        #endregion

        #region Observable

        /// <summary>
        /// Get the observable for a given type.  Only observers may observe this observable.
        /// As this observatory subscribes to the PNMLDocument.Adding observable, it can
        /// get to know about objects being added to documents.
        /// </summary>
        /// <param name="t">The type to observe added instances of.  Must be PNMLObject, or
        /// a subclass thereof.</param>
        /// <returns>the observable to observe when objects of a certain type is added.
        /// In case type t does not match PNMLObject or any subclass, null is returned.</returns>
        public IPNMLObjectObservable Observable(Type t)
        {
            // Types outside the PNMLObject hierarchy get null rather than an observatory.
            if (t == Observable_po || t.IsSubclassOf(Observable_po))
                return observatoryWithChain(t);
            return null;
        }

        #endregion

        #region Notification

        protected void update(PNMLObject obj)
        {
            // Notifying the observatory of the exact runtime type also reaches observers of every
            // base type through the chain.
            observatoryWithChain(obj.GetType()).Updater()(obj);
        }

        #endregion

        #region event handlers

        protected virtual void onAdding(PNMLObject obj)
        {
            // Subscribing to deletion here means every added object also gets the handler that
            // later unsubscribes itself.
            obj.Deleting += new DeletingEventHandler(onDeleting);
            update(obj);
        }

        protected virtual void onDeleting(IDeletable obj)
        {
            obj.Deleting -= new DeletingEventHandler(onDeleting);
        }

        #endregion

        #region Observatory end-to-end support

        /// <summary>
        /// Returns an existent PNMLObjectObservatory for type t chained together with those
        /// for all its superclasses.
        /// </summary>
        /// <param name="t">The type to return an observatory for.</param>
        /// <returns>an existent PNMLObjectObservatory for type t chained together with those
        /// all the <paramref name="t"/>'s superclasses, if any.
        /// </returns>
        private IPNMLObjectObservatory observatoryWithChain(Type t)
        {
            IPNMLObjectObservatory result = observatoryIfAny(t);
            if (result != null)
                return result;
            result = new PNMLObjectObservatory();
            // The new observatory is registered before the chain is built, so a later lookup
            // returns it without rebuilding.
            _type2obs.Add(t, result);
            IPNMLObjectObservatory requested = result;
            IPNMLObjectObservatory cObservatory;
            // The walk goes up the base types until PNMLObject; each type's updater is attached to
            // its new parent observatory.
            while (t != observatoryWithChain_po)
            {
                Type cType = t.BaseType;
                cObservatory = observatoryIfAny(cType);
                if (cObservatory == null)
                {
                    cObservatory = new PNMLObjectObservatory();
                    _type2obs.Add(cType, cObservatory);
                    result.Attach(cObservatory.Updater());
                }
                else
                {
                    result.Attach(cObservatory.Updater());
                    // Once an existing base observatory is found, its own chain is already
                    // complete, so the walk stops.
                    break;
                }
                t = cType;
                result = cObservatory;
            }
            // The returned value is the observatory created for the requested type.
            return requested;
        }

        #endregion
    }
}
