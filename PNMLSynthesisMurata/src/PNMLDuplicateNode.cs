/*
 * Duplicates a lone node: the modifier applies only when the selection holds exactly one node and
 * no pages, and NodesWithSpecialArcs does not apply to it; the selection then goes to
 * PNMLDuplicate.
 */
using PNML;
using PNML.Collections;
using PNMLModifiers;
using PNMLProperties;
using PNMLClassChecks;

namespace PNMLSynthesis.Murata
   {
    public class PNMLDuplicateNode : PNMLModifier
      {
      private static readonly IPNMLProperty hasSpecialArcs = new NodesWithSpecialArcs();
      private static readonly IPNMLModifier duplicator = new PNMLDuplicate();

      public override bool Applies( IPNMLSelectionRO sel )
         {
         if ( hasSpecialArcs.Applies( sel ) )
            return false;
         if ( !sel.Pages.IsEmpty )
            return false;

         return sel.Nodes.IsSingleton;
         }

      public override void Apply( IPNMLSelection sel )
         {
         // Rechecked so that a direct call on a selection that does not qualify changes nothing.
         if ( !Applies( sel ) )
            return;

         duplicator.Apply( sel );
         return;
         }
      }
   }
