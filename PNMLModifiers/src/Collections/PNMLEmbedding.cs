using PNML;
using PNML.Collections;

namespace PNMLModifiers.Collections
{

  /// <summary>
  /// A list containing every element from src to its image tgt.
  /// </summary>
  /// <remarks>
  /// The main use of this is that if we select a port pair containing src, then the other port contains tgt.
  /// Then, src will need to interact with tgt similarly to how it does when the pair is selected.
  /// </remarks>
  public class PNMLEmbedding
  {
        /// <summary>
        /// The given PNML element src maps to the given tgt.
        /// If src is not embedded, then return null.
        /// </summary>
        /// <param name="src">An element that might be embedded. (null is taken as a value that cannot be embedded.)</param>
        /// <returns>The element to which the element is mapped.</returns>
        public PNMLElement Of(PNMLElement src)
        {
            // A node compared against the empty base embedding, whose source is null, would match
            // null; a null src returns the base's null target.
            if (src == _source) 
              return _target;
            // Reaching the empty base without a match means src is not in the domain.
            if (_rest == null) 
              return null;
            // The chain is walked from the most recent extension back to the empty base, so lookup
            // cost grows with the number of mapped pairs.
            return _rest.Of(src);
        }

        /// <summary>
        /// Is the mapping required to be injective?
        /// </summary>
        public bool RemainsInjective { 
          get { return _remainsInjective; } 
        }

        // The element from which embedding starts.
        private readonly PNMLElement _source;

        // Whe already know that this map is injective.
        private readonly bool _isInjective = true;

        // The element to which embedding is made.
        private readonly PNMLElement _target;

        // An embedding is done successively, so we need store one at a time.
        private readonly PNMLEmbedding _rest;

        // This is propagated from the first embedding onwards down.
        private readonly bool _remainsInjective;

        /// <summary>
        /// Returns an embedding which does not contain anything yet.
        /// </summary>
        /// <param name="remainsInjective">The criterion that the mapping will stay injective.</param>
        public PNMLEmbedding(bool remainsInjective)
        {
          // An empty embedding is trivially injective, and its source and target stay null so
          // Domain and Range skip it.
          this._remainsInjective = remainsInjective;
          // _isInjective = true is set at initialisation
          // _rest is inherently null
        }

        /// <summary>
        /// Determines whether an embedding is injective.
        /// </summary>
        public bool IsInjective
        {
            get
            {
                return _isInjective;
            }
        }

        /// <summary>
        /// Creates a new map by extending the given one with a new element to be mapped to another one.
        /// </summary>
        /// <remarks>
        /// The injectivity is cached.
        /// </remarks>
        /// <param name="emb">Elements already mapped.</param>
        /// <param name="src">The source element.</param>
        /// <param name="tgt">The target element.</param>
        public PNMLEmbedding(PNMLEmbedding emb, PNMLElement src, PNMLElement tgt)
        {
          this._source = src;
          this._target = tgt;
          this._rest = emb;
          this._remainsInjective = emb._remainsInjective;
          // Injectivity is decided once per extension against the previous range, so a repeated
          // target makes this and every later extension non-injective, whatever RemainsInjective
          // says.
          this._isInjective = emb._isInjective && (!emb.Range.Contains(tgt));
        }

        /// <summary>
        /// The elements this maps to an image element in the Range.
        /// </summary>
        public IPNMLsRO<PNMLElement> Domain
        {
            get
            {
                PNMLs<PNMLElement> dom = new PNMLs<PNMLElement>();
                // The empty base has a null source and contributes nothing; a non-null source may
                // still map to a null target.
                if (_source != null)
                  dom.Add(_source);
                if (_rest != null)
                  dom.AddRange(_rest.Domain);
                return dom;
            }
        }

        /// <summary>
        /// The image elements to which the corresponding elements in the Domain are mapped.
        /// </summary>
        public IPNMLsRO<PNMLElement> Range
        {
            get
            {
                PNMLs<PNMLElement> ran = new PNMLs<PNMLElement>();
                // Guarded by the source rather than the target, so Range stays aligned with Domain
                // and may contain a null target.
                if (_source != null)
                    ran.Add(_target);
                if (_rest != null)
                    ran.AddRange(_rest.Range);
                return ran;
            }
        }

        /// <summary>
        /// This is used to determine whether two nodes are embeddable into each other,
        /// without existing embeddings.
        /// </summary>
        /// <param name="src"></param>
        /// <param name="tgt"></param>
        /// <returns></returns>
        private static bool nodeIsEmbeddableToInIsolation (PNMLNode src, PNMLNode tgt)
        {
			// Node compatibility is delegated entirely to the merge rule, so embedding and merging
			// accept the same node pairs.
			return PNMLMergeNodes.CanSwallow(src, tgt);
        }

        /// <summary>
        /// This is used to determine whether two arcs are embeddable into each other,
        /// without existing embeddings.
        /// </summary>
        /// <param name="src"></param>
        /// <param name="tgt"></param>
        /// <returns></returns>
        private static bool arcIsEmbeddableToInIsolation(PNMLArc src, PNMLArc tgt)
        {
            // Only the source arc's type is checked, and its consumed and produced token counts
            // must not exceed the target's.
            return PNMLTransPlaceArc.IsDirectedChannelType(src.FullType)
                && src.NrTokensConsumed <= tgt.NrTokensConsumed && (!(src.NrTokensProduced > tgt.NrTokensProduced));
        }

        public delegate bool ExtensibilityPredicate(PNMLEmbedding e, PNMLElement src, PNMLElement tgt);

        /// <summary>
        /// Can the given source be mapped to the given target?
        /// </summary>
        /// <remarks>
        /// The criteria are as follows:
        /// * If the source is already mapped there is a trouble.
        /// * If injectivity is required and the target is an image of some other source, then there is a trouble.
        /// * If the source is a node and the target is either not or the nodes cannot be embedded into each other in isolation,
        ///   then there is a trouble.
        /// * If the source is an arc and the target is also an arc, then:
        ///   * If they cannot be embedded to each other in isolation, then again there is a trouble.
        ///   * If the endpoints of the source are not mapped to the respective endpoints of the target, there is a trouble.
        /// * If source and target are not both nodes or both arcs, there is a trouble as well.
        /// * Nodes passing the above checks are judged to be proper, extensibility is fulfilled.
        /// 
        /// Afterthought:
        /// * Arcs should be embeddable into other arcs as well.
        /// * When the whole arc is mapped somewhere, do we need the whole endpoints as well?
        /// </remarks>
        /// <param name="src">The source element that is possibly already mapped.</param>
        /// <param name="tgt">The target element.</param>
        /// <returns>Whether adding a new mapping src maps to tgt is possible.</returns>
        public bool IsExtensibleTo(PNMLElement src, PNMLElement tgt)
        {
          // A source already in the domain cannot be remapped, because Of would keep returning the
          // newer pair first.
          if (Of (src) != null)
            return false;
          // When injectivity is not required, a shared target is allowed here but still clears
          // IsInjective on the resulting embedding.
          if (_remainsInjective && Range.Contains (tgt))
            return false;
          if (src is PNMLNode && tgt is PNMLNode)
          {
            if (!nodeIsEmbeddableToInIsolation((PNMLNode)src, (PNMLNode)tgt))
              return false;
          }
          else if (src is PNMLArc && tgt is PNMLArc)
          {
            PNMLArc source = (PNMLArc)src;
            PNMLArc target = (PNMLArc)tgt;
            if (!arcIsEmbeddableToInIsolation (source, target))
              return false;
            // Arcs are checked only after their endpoints, so endpoints must be mapped before
            // their arcs; either orientation of the endpoints is accepted.
            if (Of(source.sourceNode) == target.sourceNode && Of(source.targetNode) == target.targetNode)
              return true;
            if (Of(source.sourceNode) == target.targetNode && Of(source.targetNode) == target.sourceNode)
              return true;
            return false;
          }
          else
            return false;
          // Only node pairs reach this point.
          return true;
        }

    }

}
