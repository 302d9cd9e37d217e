/*
 * Wraps one subkey under HKEY_CURRENT_USER as a string-keyed value store that opens or creates the
 * key on first access. Reads return null and writes do nothing when the key cannot be opened.
 */
using System;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Velvonix.Registry
{
		public sealed class ObjectInRegistry 
		{
			private readonly string _myAppKeyName;
			private RegistryKey _myAppHKCUKey;

			public ObjectInRegistry(string subkeyname) {
				this._myAppKeyName = subkeyname;
			}
			
			private void initializeOnce()
			{ 
				// Runs again on each access while the key is still null.
				if (this._myAppHKCUKey == null) {
					try {
						this._myAppHKCUKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(this._myAppKeyName);
					}
					catch(Exception) {
						this._myAppHKCUKey = null;
					}
					if (this._myAppHKCUKey == null)
						MessageBox.Show("Warning: cannot write to the Windows registry - your preferences will not be saved across sessions.");
				}
			}
			public object this[string key] 
			{
				get 
				{ 
					this.initializeOnce();
					if (this._myAppHKCUKey == null)
						return null;
					return this._myAppHKCUKey.GetValue(key);
				}
				set 
				{
					this.initializeOnce();
					if (this._myAppHKCUKey != null) {
						// Assigning null deletes the value, and a missing value is ignored.
						if (value == null) {
							try {
								this._myAppHKCUKey.DeleteValue(key);	
							} catch {
							    }
						} else
							this._myAppHKCUKey.SetValue(key, value);
						// Commits the change to the registry at once.
						this._myAppHKCUKey.Flush();
					}
				}
			}
		}
}
