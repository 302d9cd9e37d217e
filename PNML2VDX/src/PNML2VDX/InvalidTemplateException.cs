/*
 * Raised when the Visio template lacks a page, or lacks a master shape for some kind.
 */
using System;

namespace PNML2VDX
{
    public class InvalidTemplateException : PNML2VDXException
    {
        public InvalidTemplateException( String message) : base(message) { }
    }
}
