/*
 * A pin that stands in a page-container subnet for a place or another pin elsewhere, reached
 * through a page hatch arc that the container supplies. Its name, description and underlying place
 * all come from following Ref down to a real place, and RecRef records the whole chain of
 * referenced nodes. Construction registers the pin on the arc's pin list and with its Ref, and
 * deleting the last pin on an arc deletes the arc. Copying produces either a new pin or, when the
 * target net can't refer to the copied Ref, an ordinary place with the same storedness,
 * case-sensitivity and marking.
 */
using System;

using PNML.Observation;
using PNMLUtilities;
using System.Collections.Generic;
using System.Drawing;
using PNML.Collections;

namespace PNML
{
    public class PNMLReferencePlace : PNMLRefOrPlace
    {
        #region Private fields

        /// <summary>
        /// We can't use the ReferTo, because it will cascade our recref
        /// list with nodes in this page, if any,
        /// but referring to those has no meaning.
        /// </summary>
        private readonly PNMLRefOrPlace _ref;
        private readonly PNMLPageHatchArc _pageArc;
        private readonly PNMLSubnetIn<PNMLPage> _container;

        #endregion

        #region Identifier keys

        public override string kind
        {
            get
            {
                return "pin";
            }
        }

        public override string IdPrefix
        {
            get { return "pn"; }
        }

        /// <summary>
        /// Reads and writes go to the underlying place, so renaming a pin renames the place and
        /// every other pin on it.
        /// </summary>
        public override string Name
        {
            get { return MyPlace.Name; }
            set { MyPlace.Name = value; }
        }

        public override string Description
        {
            get { return MyPlace.Description; }
            set { MyPlace.Description = value; }
        }

        #endregion

        #region Attribute properties

        public string ArcType
        {
            get { return _pageArc.FullType; }
        }

        public PNMLPageHatchArc Arc
        {
            get { return _pageArc; }
        }

        /// <summary>
        /// Holds Ref plus everything Ref itself refers to, filled once in the constructor. Example:
        /// pin A on place P has {P}; pin B on A gets {A, P}.
        /// </summary>
        private readonly IPNMLs<PNMLRefOrPlace> _recRef = new AutoDeletingCollection<PNMLRefOrPlace>();
        public override IPNMLsRO<PNMLRefOrPlace> RecRef
        {
            get { return _recRef; }
        }

        public PNMLRefOrPlace Ref
        {
            get { return _ref; }
        }

        public PNMLSubnetIn<PNMLPage> ContainerSubnet
        {
            get { return _container; }
        }

        #endregion

        #region Constructors

        public PNMLReferencePlace(System.Drawing.Point center, System.Drawing.Size size,
                                    PNMLRefOrPlace refOrPlace, PNMLSubnetIn<PNMLPage> container)
            : this(center, size, refOrPlace, container, "")
        {
        }

        public PNMLReferencePlace(System.Drawing.Point center, System.Drawing.Size size,
                                    PNMLRefOrPlace refOrPlace, PNMLSubnetIn<PNMLPage> container, string id)
            : base(center, size, container, id)
        {
            // The arc is fetched before the pin adds itself to its Pins, which onDelete later
            // counts.
            _pageArc = container.PageArcTo(refOrPlace);
            _container = container;
            _ref = refOrPlace;
            _pageArc.Pins.Add(this);
            _recRef.Add(refOrPlace);
            // Uses Ref, assigned just above, to copy its chain; a place adds nothing here because
            // its RecRef is empty.
            _recRef.AddRange(Ref.RecRef);
            Ref.OnAddedRef(this);
            Deleting += new DeletingEventHandler(onDelete);
        }

        private void onDelete(IDeletable d)
        {
            Deleting -= new DeletingEventHandler(onDelete);
            // Only the last remaining pin on the arc deletes it; while other pins remain, the arc
            // stays.
            if (Arc.Pins.IsSingleton)
                Arc.Delete(); // cascade chain of PNMLReferencePlace-s
        }

        #endregion

        #region Visitable interface

        public override void Accept(IVisitEPNML visitor)
        {
            visitor.visitReferencePlace(this);
        }

        #endregion

        #region Abstract overriders

        public override bool CanChangeAdjacentArcTypeTo(string arcType)
        {
            // The storedness of the place at the bottom of the chain decides whether an arc of
            // this type fits.
            PNMLReferencePlace bottom = LastRef;
            if (bottom.MyPlace.IsStore != PNMLTransPlaceArc.IsStoreType(arcType))
                return false;
            return true;
        }

        #endregion

        #region Class-specific overriders

        public override PNMLPlace MyPlace
        {
            get
            {
                if (Ref == null)
                    return null;
                return Ref.MyPlace;
            }
        }

        /// <summary>
        /// Since the Ref-property returns a reference place itself only
        /// if there is no underlying place (i.e. Ref is itself a reference place),
        /// and it then returns its Ref, and so on recursively, this property
        /// will return the bottom of a chain of reference places.
        /// </summary>
        public PNMLReferencePlace LastRef
        {
            get
            {
                if (Ref == null)
                    return null;
                if (Ref is PNMLReferencePlace)
                    return ((PNMLReferencePlace)Ref).LastRef;
                return this;
            }
        }

        public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            // Elements already copied, or that are themselves copies, are skipped, which stops
            // repeated copying through the referring pins and arcs handled below.
            if (old2new.Of(this) != null || old2new.Original(this) != null)
                return;
            PNMLRefOrPlace otherRef = (PNMLRefOrPlace)old2new.Of(Ref);
            // When copying within the same container and Ref has no copy yet, the copy refers to
            // the same Ref, and Ref is mapped to itself.
            if (otherRef == null && net == Container)
            {
                // referring to the same ref in this page
                otherRef = Ref;
                old2new.SetOf(Ref, Ref);
            }
            PNMLSubnetIn<PNMLPage> net2 = net as PNMLSubnetIn<PNMLPage>;
            // Falls back to a plain place when the target is not a page-container subnet, no Ref
            // is available, or the target can't refer to it.
            if (net2 == null || otherRef == null || !net2.CanHaveRefTo(otherRef))
            {
                // can not refer to any such page, hence must make a place
                PNMLPlace result = new PNMLPlace(
                    MyPlace.IsStore,            // same storedness
                    MyPlace.IsCaseSensitive,    // same case-sensitivity
                    Center, Dimension, net);
                old2new.SetOf(this, result);
                result.Name = Name;
                result.Description = Description;
                result.Document.GameState.PlaceMarking[result].AddBag(MyPlace.Marking);
                return;
            }
            PNMLReferencePlace result2 =
                new PNMLReferencePlace(Center, Dimension, otherRef, net2);
            old2new.SetOf(this, result2);
            old2new.SetOf(Arc, result2.Arc);
            result2.Name = Name;
            result2.Description = Description;
            // The new pin's arc receives the same support points as this pin's arc, replacing any
            // it already had.
            result2.Arc.SupportPoints.Clear();
            result2.Arc.SupportPoints.AddRange(Arc.SupportPoints);
            // In the same container, pins referring to this one and the arcs on it are copied too,
            // so the copy has the same surroundings.
            if (result2.Container == Container)
            {
                foreach (PNMLReferencePlace refplace in ReferringRefs)
                {
                    refplace.CopyToUsing(refplace.Container, old2new);
                }
                foreach (PNMLTransPlaceArc arc in ConnectingArcs)
                {
                    // Mapping the transition to itself makes the arc copy attach to the existing
                    // transition rather than to a new one.
                    old2new.SetOf(arc.transNode, arc.transNode); // already existing, by definition
                    arc.CopyToUsing(Container, old2new);
                }
            }
        }

        #endregion
    }
}
