using PNML.Collections;

namespace PNML
  {
  public class PNMLUncasedTokenBag : PNMLUniformlyCasedTokenBag
    //! Ddroping the token case for all added tokens.
    {
    /// <summary>
    /// Null tokens are ignored; every other token enters the bag without a case.
    /// </summary>
    public override void Add(PNMLTokenContent token)
      { if (token == null)
          return;
        // A cased token is replaced by a fresh uncased one, so its content is not kept.
        if (token.tokenCase == null)
             base.Add(token);
        else base.Add(new PNMLTokenContent());
      }
    /// <summary>
    /// Nothing to clear, since this bag never holds cased tokens.
    /// </summary>
    public override void ClearCased() { }
    }
  }
