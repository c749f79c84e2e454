using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace Dbasic {
	/// <summary>
	/// Runtime helpers that the compiled program calls through its Other field.
	/// </summary>
	public class Other {
		b4p b;

		public Other(b4p b) {
			this.b=b;
		}

		/// <summary>
		/// Turns a control name into the part of its htControls key after the leading "_". A name
		/// such as "Main.MainFrm" carries its module and gives "_main_mainfrm"; a bare name is
		/// placed under the given module: ("availableIcons","main") gives "_main_availableIcons".
		/// </summary>
		public static string FixRuntimeControlName(string name,string module) {
			if (name.IndexOf('.')>=0) return "_"+name.Replace('.','_').ToLower(b4p.cul);
			return "_"+module+"_"+name;
		}

		/// <summary>
		/// The controls placed on the named form, each as "Module.name", the form that
		/// FixRuntimeControlName turns back into its key.
		/// </summary>
		public string[] GetControls(string module,string formName) {
			Control form=(Control)b.htControls["_"+FixRuntimeControlName(formName,module).ToLower(b4p.cul)];
			string formModule=formName.Substring(0,formName.IndexOf('.'));
			string keyPrefix="__"+formModule.ToLower(b4p.cul)+"_";
			ArrayList names=new ArrayList();
			foreach (Control c in form.Controls) {
				if (c.Name.StartsWith(keyPrefix)) names.Add(formModule+"."+c.Name.Substring(keyPrefix.Length));
			}
			return (string[])names.ToArray(typeof(string));
		}

		/// <summary>
		/// Adds the full paths of the files in dir that match pattern to the ArrayList stored under
		/// listKey, and returns how many were found.
		/// </summary>
		public int FileSearch(string listKey,string dir,string pattern) {
			string[] files=Directory.GetFiles(dir,pattern);
			((ArrayList)b.htControls[listKey]).AddRange(files);
			return files.Length;
		}

		public string GetStringFromObject(object o) {
			return o==null?"":o.ToString();
		}

		/// <summary>
		/// Starts the program with the arguments and returns without waiting. Where Mono splits the
		/// arguments by shell rules, a backslash would escape the next character, so each one is
		/// doubled to reach the program as written, as on Windows.
		/// </summary>
		public void Shell(string file,string args) {
			if (Path.DirectorySeparatorChar=='/') args=args.Replace("\\","\\\\");
			ProcessStartInfo psi=new ProcessStartInfo(file,args);
			psi.UseShellExecute=false;
			Process.Start(psi);
		}
	}

	/// <summary>The type behind b4p's numbersCompare field.</summary>
	public class CCompareNumbers {
	}

	/// <summary>A file stream that the program keeps in htStreams and closes by this interface.</summary>
	public interface IStream {
		void Close();
	}

	public class CStreamWriter : StreamWriter, IStream {
		public CStreamWriter(string path,bool append,Encoding encoding) : base(path,append,encoding) {
		}
	}

	public class CStreamReader : StreamReader, IStream {
		public CStreamReader(string path,Encoding encoding) : base(path,encoding) {
		}
	}
}
