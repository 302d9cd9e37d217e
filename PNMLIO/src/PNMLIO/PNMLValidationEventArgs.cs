using System.Xml.Schema;

namespace PNMLIO
{
    /// <summary>
    /// Exposes a ValidationEventArgs as a property.
    /// </summary>
    public class PNMLValidationEventArgs
    {
        /// <summary>
        /// Fixed at construction; handlers read its Severity to decide on cancelling.
        /// </summary>
        readonly ValidationEventArgs _schemaEvent;
        /// <summary>
        /// Set by constructor.
        /// </summary>
        public ValidationEventArgs SchemaValidationEvent => _schemaEvent;
        bool _cancel;
        /// <summary>
        /// Handlers set this to ask the serializer to stop loading; it starts false.
        /// </summary>
        public bool Cancel
        {
            get { return _cancel; }
            set { _cancel = value; }
        }

        public PNMLValidationEventArgs(ValidationEventArgs e)
        {
            _schemaEvent = e;
        }
    }
}
