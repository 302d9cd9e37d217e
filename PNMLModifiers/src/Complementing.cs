using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Applies the modifier to a copy of the selection and selects only the elements it added.
    /// If nothing was added, the original selection is kept.
    /// </summary>
    public class PNMLAddedOrOriginal : PNMLModifier
    {
         /// <summary>
         /// modifier applied to the copy
         /// </summary>
         private readonly IPNMLModifier modifier;
         /// <summary>
         /// constructor, what else to say
         /// </summary>
         /// <param name="m"></param>
         public PNMLAddedOrOriginal(IPNMLModifier m)
         {
             modifier = m;
         }
        /// <summary>
        /// is it applicable? yes, if the modifier is applicable
        /// </summary>
        /// <param name="sel">given selection</param>
        /// <returns></returns>
         public override bool Applies(IPNMLSelectionRO sel)
         {
             return modifier.Applies(sel);
         }
         /// <summary>
         /// applies the modifier to a copy of the given selection and keeps the added elements, if any
         /// </summary>
         /// <param name="sel">given selection</param>
         public override void Apply(IPNMLSelection sel)
         {
             // The modifier runs on a clone, but any changes it makes to the net itself are kept.
             IPNMLSelection compl = sel.Clone();
             modifier.Apply(compl);
             foreach (PNMLElement elem in sel)
                 compl.Remove(elem);
             // When nothing was added the caller's selection is left as it was, though the net may
             // already be changed.
             if (compl.IsEmpty)
                 return;
             
             sel.Clear();
             sel.AddRange(compl);
         }
    }
    /// <summary>
    /// Applies the wrapped modifier and adds back those originally selected elements
    /// that still belong to the net.
    /// </summary>
    public class PNMLAddedAndOriginal : PNMLWrapperModifier
    {
        public PNMLAddedAndOriginal(IPNMLModifier member)
            : base(member)
        { }
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLNet net = sel.Net;
            // The original selection is saved before the wrapped modifier can change or clear it.
            IPNMLSelection orig = sel.Clone();
            base.Apply(sel);
            // Only original elements still in the net are added back, so deleted ones are not
            // revived.
            IPNMLSelection onlyOrig = net.ContentAsSelection;
            foreach(PNMLElement elem in orig)
                if (onlyOrig.Contains(elem))
                    sel.Add(elem);
        }
    }
}
