/*
 * Adds self-loops: PNMLPlaceLoopAddition gives each selected transition a new one-token place, and
 * PNMLLoopAddition gives each selected place a new transition, each joined to its partner by a
 * "biflow" connection. The new nodes and arcs join the selection, then one static
 * PNMLUnOverlapWithRest pass runs over it.
 */
using System.Collections.Generic;
using System.Drawing;
using PNML;
using PNML.Collections;
using PNMLModifiers;

namespace PNMLSynthesis.Murata
   {
   public class PNMLPlaceLoopAddition : PNMLModifier
      {
      private static readonly IPNMLModifier apply_imod = new PNMLUnOverlapWithRest();

      public override bool Applies( IPNMLSelectionRO sel )
         {
         return sel.Transitions.Count > 0;
         }

      public override void Apply( IPNMLSelection sel )
         {
         PNMLPlace node;

         foreach( var inode in sel.Transitions )
            {
            // The new place sits 50 units below the transition's centre, e.g. centre (100, 40)
            // gives (100, 90); any overlap is left to the final pass.
            node = new PNMLPlace( false, false, new Point( inode.cX, inode.cY + 50 ), PNMLRefOrPlace.DefaultSize, sel.Net );
   
            node.Marking.Add( new PNMLTokenContent() );
            
            sel.Add( node );
            sel.AddRange(
            PNMLConnectHereWithType.Connect( node, inode, "biflow" )
			   );
            }
	     // Runs once, after the loop, over the selection enlarged with every new node and arc.
	     apply_imod.Apply( sel );
         }
      }

   public class PNMLLoopAddition : PNMLModifier
      {
      private static readonly IPNMLModifier apply_imod = new PNMLUnOverlapWithRest();

      public override bool Applies( IPNMLSelectionRO sel )
         {
         return sel.Places.Count > 0;
         }

      public override void Apply( IPNMLSelection sel )
         {
         PNMLTransition node;

         foreach ( var inode in sel.Places )
            {
            node = new PNMLTransition( false, new Point( inode.cX, inode.cY + 50 ), PNMLNode.DefaultSize, sel.Net );

            sel.Add( node );
            sel.AddRange(
            PNMLConnectHereWithType.Connect( inode, node, "biflow" )
			   );
            }
	     apply_imod.Apply( sel );
         }
      }
   }
