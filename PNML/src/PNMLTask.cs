/*
 * Pairs a transition with the token case it runs for. The case may be null, and then ToString
 * shows only the transition; otherwise it adds the case's sequence number in parentheses.
 */
namespace PNML  {
    public class PNMLTask : Deletable {
        private readonly PNMLTransition _trans;
        private readonly PNMLCase _case;

        public PNMLTransition Transition => _trans;

        public PNMLCase TokenCase => _case;

        public PNMLTask(PNMLTransition trans, PNMLCase tokenCase) {
            _trans = trans;
            _case = tokenCase;
        }

        public override string ToString() {
            if (_case == null) return _trans.ToString();
            return _trans + " (" + _case.SeqNr + ")";
        }
    }

}
