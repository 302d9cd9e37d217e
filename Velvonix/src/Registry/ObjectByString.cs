/*
 * Builds one shared ObjectInRegistry for "Software\<company>\<product>", using the running Windows
 * Forms application's names, and exposes it as Default.
 */
namespace Velvonix.Registry
{
    using Microsoft.Win32;
    using System.Windows.Forms;

    public sealed class ObjectByString
    {
        private static readonly string _defaultAppKeyName = "Software\\" + Application.CompanyName + "\\" + Application.ProductName;
        private static readonly ObjectInRegistry _defaultOiR = new ObjectInRegistry(_defaultAppKeyName);

        public static ObjectInRegistry Default
        {
            get
            {
                return _defaultOiR;
            }
        }
    }
}
