/*
 * Base exception for converter errors, plus an IOException wrapper whose Message appends the
 * wrapped system error text on a new line.
 */
using System;

namespace PNML2VDX
{
    public abstract class PNML2VDXException : Exception
    {
        protected PNML2VDXException( String message) : base(message) { }
    }
    public class IOException : PNML2VDXException
    {
        private readonly System.IO.IOException _ioException;
        public IOException( System.IO.IOException ioException, String msg) : base(msg) {
            _ioException = ioException;
        }
        /// <summary>
        /// These members hide the base ones rather than override them, so code holding a plain
        /// Exception reference sees neither.
        /// </summary>
        public new Exception InnerException { get { return _ioException; } }
        public new string Message { get { return base.Message + ": " + Environment.NewLine + _ioException.Message; } }
    }
}
