using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic;

namespace PNMLExtension.My {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0"), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
    class MyApplication : ApplicationBase {
        public MyApplication() {
        }
    }
}
