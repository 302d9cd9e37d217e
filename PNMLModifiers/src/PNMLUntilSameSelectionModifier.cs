/*
 * Runs its members repeatedly on a watched copy of the selection until one full pass changes
 * nothing, then copies the result back into the selection.
 */
using System.Diagnostics.CodeAnalysis;
using PNML;
using PNML.Collections;

namespace PNMLModifiers {
  public class PNMLUntilSameSelectionModifier
    : PNMLCompositeModifier {

    public PNMLUntilSameSelectionModifier
      (params IPNMLModifier[] members) : base(members) {
        // EMPTY
    }

    private bool changed ;

    private void isChanged() {
      changed = true ;
    }

    public override bool Applies
      (IPNMLSelectionRO sel) {
      // Only the first member decides; with no members the answer is false.
      foreach(var m in Members)
        return m.Applies(sel) ;
      return false ;
    }

    public override void Apply(IPNMLSelection sel) {
      var modifiableSel
        = new PNMLObservableSelection(sel.Net) ;
      modifiableSel.Changed
        += isChanged ;
      modifiableSel.AddRange(sel);
      // Set so the first pass runs; each pass clears it, and the copy's Changed event sets it
      // again.
      this.changed = true ;
      //.................................
      while(changed) {
        this.changed = false ;
        foreach(var m in Members)
          if(m.Applies(modifiableSel))
            m.Apply(modifiableSel) ;
      }
      sel.Clear() ;
      sel.AddRange(modifiableSel);
    }

  } // class PNMLUntilSameSelectionModifier
}
