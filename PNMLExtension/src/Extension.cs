using PNML;
using System.Windows.Forms;

namespace PNMLExtension {
    /// <summary>
    /// CLass dedicated to reading and writing extensions in an object.
    /// </summary>
    public abstract partial class Extension : PNMLIO.IPNMLExtensionSerializer {
    }
}
