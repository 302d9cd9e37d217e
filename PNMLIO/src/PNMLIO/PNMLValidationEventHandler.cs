using System;

namespace PNMLIO
{
    /// <summary>
    /// Event delegate that handles PNMLValidationEvents from an xmldocument
    /// during validation.
    /// </summary>
    /// <param name="sender">Object that raised the PNMLValidationEvent.</param>
    /// <param name="e">The PNMLValidationEventArgs to handle.</param>
    public delegate void PNMLValidationEventHandler(object sender, PNMLValidationEventArgs e);
}
