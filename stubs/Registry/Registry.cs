// Stand-in for the outside registry library that the settings program calls as Registry.Registry.
// It keeps only the members the program uses and hands every call on to Microsoft.Win32.Registry
// (under Mono the registry lives in files; MONO_REGISTRY_PATH points the machine hive at a folder).
using Microsoft.Win32;

namespace Registry {
	public class Registry {
		RegistryKey root=Microsoft.Win32.Registry.CurrentUser;

		/// <summary>0x80000001 is the current user's hive, 0x80000002 the machine's.</summary>
		public void RootKey(uint key) {
			root=key==0x80000002u?Microsoft.Win32.Registry.LocalMachine:Microsoft.Win32.Registry.CurrentUser;
		}

		/// <summary>The stored value, or null when the key or the value is missing.</summary>
		public object GetValue(string subKey,string name) {
			using (RegistryKey k=root.OpenSubKey(subKey)) {
				return k==null?null:k.GetValue(name);
			}
		}

		public void SetDWordValue(string subKey,string name,int value) {
			Set(subKey,name,value,RegistryValueKind.DWord);
		}

		public void SetStringValue(string subKey,string name,string value) {
			Set(subKey,name,value,RegistryValueKind.String);
		}

		void Set(string subKey,string name,object value,RegistryValueKind kind) {
			using (RegistryKey k=root.CreateSubKey(subKey)) {
				k.SetValue(name,value,kind);
				k.Flush();
			}
		}
	}
}
