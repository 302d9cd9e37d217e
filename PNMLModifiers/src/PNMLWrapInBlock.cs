using System.Drawing;

using PNML;
using PNML.Collections;

using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// This modifier returns a block from a selection of nodes.
    /// </summary>
    public class PNMLWrapInBlock : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
            { return ! sel.IsEmpty; }

        /// <summary>
        /// This modifier returns a block from a selection of nodes.
        /// </summary>
        /// <param name="sel">The selection to become a block.</param>
        public override void Apply(IPNMLSelection sel)
        {
          // The check runs before adding the block; a block covering the whole net takes the net's
          // name and description.
          bool entireNet = sel.Includes(sel.Net.ContentAsSelection);
          PNMLBlock block = new PNMLBlock(sel.Center, sel.BoundingBoxMargined.Size, sel.Net);
          if (entireNet) {
            block.Name = sel.Net.Name;
            block.Description = sel.Net.Description;
          }
          // The block is added to the selection, and the original elements stay selected.
          sel.Add(block);
        }

    }

}
