using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Transforms biflow type arcs into two opposite unidirectional arcs and vice versa.
    /// </summary>
    /// <remarks>
    /// The two parameters <code>BiflowsAllowed</code> and <code>OppositeFlowsAllowed</code> decide how to transform.
    /// <list type="number">
    /// <item>Biflow arcs are to be turned into opposite arcs, if biflows are not allowed but opposite flows are.</item>
    /// <item>Opposite arcs vice versa.</item>
    /// <item>No transformation other wise.</item>
    /// </list>
    /// </remarks>
    public class PNMLBiflowControlModifier : PNMLModifier
    {
        private readonly IPNMLModifier _bi2oppositeModifier = new PNMLBiflowToOppositeModifier();
        private readonly IPNMLModifier _opposite2biModifier = new PNMLCombineToBiflow();

        private bool _biflowsAllowed = true;
        private bool _oppositeFlowsAllowed = true;

        /// <summary>
        /// Toggles whether the biflows are to be resolving into opposite flows.
        /// </summary>
        public bool BiflowsAllowed
        {
            get
            {
                return _biflowsAllowed;
            }
            set
            {
                _biflowsAllowed = value;
            }
        }

        /// <summary>
        /// Toggles whether the opposite flows are be resolved into biflows.
        /// </summary>
        public bool OppositeFlowsAllowed
        {
            get
            {
                return _oppositeFlowsAllowed;
            }
            set
            {
                _oppositeFlowsAllowed = value;
            }
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            // When both forms are allowed, or neither is, nothing is converted.
            if (_biflowsAllowed && _oppositeFlowsAllowed)
                return false;
            if (!_biflowsAllowed && _oppositeFlowsAllowed)
                return _bi2oppositeModifier.Applies(sel);
            if (_biflowsAllowed && !_oppositeFlowsAllowed)
                return _opposite2biModifier.Applies(sel);
            return false;
        }

        /// <summary>
        /// Resolves biflows into opposite flows or vice versa.
        /// </summary>
        /// <param name="sel">Given selection.</param>
        public override void Apply(IPNMLSelection sel)
        {
            if (_biflowsAllowed && _oppositeFlowsAllowed)
                return;
            // If neither form is allowed, Apply still converts biflows to opposite flows, while
            // Applies returns false.
            if (!_biflowsAllowed)
            {
                _bi2oppositeModifier.Apply(sel);
                return;
            }
            // Only reached when biflows are allowed and opposite flows are not.
            _opposite2biModifier.Apply(sel);
        }
    }
}
