namespace PNML
{
    using PNML.Collections;
    /// <summary>
    /// a PNMLHalfFiring is a container for one half of a transition firing,
    /// either the consumption or the production of tokens
    /// </summary>
    public class PNMLHalfFiring : Deletable
    {
        private readonly bool _isConsumption;
        private readonly PNMLJob _job;
        private readonly PNMLTransition _trans;
        private readonly IPNMLPlaceMarkingRO _tokens;

        /// <summary>
        /// All fields are set once here and read-only afterwards.
        /// </summary>
        public PNMLHalfFiring(bool isConsumption, PNMLJob job,
            PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
        {
            _isConsumption = isConsumption;
            _job = job;
            _trans = trans;
            _tokens = tokens;
        }

        /// <summary>
        /// whether this is a Consumption or Production
        /// </summary>
        public bool IsConsumption
        {
            get { return _isConsumption; }
        }
        /// <summary>
        /// Job that must precede this operation
        /// </summary>
        public PNMLJob Job
        {
            get { return _job; }
        }
        /// <summary>
        /// the transition firing
        /// </summary>
        public PNMLTransition Transition
        {
            get { return _trans; }
        }
        /// <summary>
        /// the tokens to be removed from input places (or added to output places)
        /// </summary>
        public IPNMLPlaceMarkingRO Tokens
        {
            get { return _tokens; }
        }
    }
}
