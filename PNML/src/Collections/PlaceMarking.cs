/*
 * Declares the place marking contract in three parts: a read-only view for tokens per place and
 * token queries, a write-only part that clears cased tokens and supports recursive clearing, and a
 * combined interface that inherits both.
 */
namespace PNML.Collections
  {
  public interface IPNMLPlaceMarkingRO : IPNMLBagRO<PNMLPlace>, IPNMLEnumerable<PNMLPlace>
    { IPNMLTokenBag this[PNMLPlace place]	{ get;}	
      bool HasPlaces { get; }
      bool HasNoTokens { get; }
      bool HasTokensInMultiplePlaces { get; }
      PNMLTokenContent SomeTokenFor(PNMLCase tokenCase);
      
      /// <summary>
      /// Any case-sensitive token.
      /// </summary>
      PNMLTokenContent SomeCasedToken { get;}
      IPNMLPlaceMarking CloneTo(PNMLDocument doc);
      PNMLTokenContent Merged { get;}
    }
  public interface IPNMLPlaceMarkingWO : IRecursivelyClearable
    { void ClearCased();
    }
  public interface IPNMLPlaceMarking : IPNMLPlaceMarkingRO, IPNMLPlaceMarkingWO
    {
    }
  }
