using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization=true)]

/// <summary>
/// Starts the settings program as Main does, new b4p(args) on a UI thread of its own, from the
/// program folder app/ beside the tests, with the registry and the stand-ins' log in that folder.
/// </summary>
sealed class ProgramRun {
	public static readonly string Dir=Path.Combine(AppDomain.CurrentDomain.BaseDirectory,"app");
	public static readonly string Log=Path.Combine(Dir,"device.log");
	public const string Settings=@"Software\TitaniumWeather",Pages=@"Software\Microsoft\CHome\TitaniumWeather";
	static readonly Type type;

	static ProgramRun() {
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH",Path.Combine(Dir,"registry"));
		Environment.SetEnvironmentVariable("DEVICE_LOG",Log);
		type=Assembly.LoadFrom(Path.Combine(Dir,"b4p.exe")).GetType("Dbasic.b4p");
	}

	/// <summary>Empties the registry keys, the log and the backup that an earlier run left.</summary>
	public static void Reset() {
		Registry.LocalMachine.DeleteSubKeyTree(Settings,false);
		Registry.LocalMachine.DeleteSubKeyTree(@"Software\Microsoft\CHome",false);
		File.Delete(Log);
		if (Directory.Exists(Path.Combine(Dir,"TWBackup.txt"))) Directory.Delete(Path.Combine(Dir,"TWBackup.txt"));
		File.Delete(Path.Combine(Dir,"TWBackup.txt"));
	}

	public static void Set(string key,string name,object value) {
		using (RegistryKey k=Registry.LocalMachine.CreateSubKey(key)) k.SetValue(name,value);
	}

	public static string Get(string key,string name) {
		using (RegistryKey k=Registry.LocalMachine.OpenSubKey(key)) {
			object value=k==null?null:k.GetValue(name);
			return value==null?null:value.ToString();
		}
	}

	/// <summary>The stand-ins' runs in the order they were started: file name and arguments.</summary>
	public static string[] Runs() {
		if (!File.Exists(Log)) return new string[0];
		return File.ReadAllLines(Log).Select(l=>l.Split(new[]{' '},2)).OrderBy(p=>int.Parse(p[0])).Select(p=>p[1]).ToArray();
	}

	readonly object b;
	readonly Thread ui;

	public ProgramRun(params string[] args) {
		b=FormatterServices.GetUninitializedObject(type);
		ConstructorInfo ctor=type.GetConstructor(new[]{typeof(string[])});
		ui=new Thread(()=>ctor.Invoke(b,new object[]{args}));
		ui.SetApartmentState(ApartmentState.STA);
		ui.IsBackground=true;
		ui.Start();
		Wait(()=>!ui.IsAlive||(Main!=null&&Main.IsHandleCreated&&Main.Visible));
	}

	public Form Main { get { return Field<Form>("mainForm"); } }
	public Form Shown { get { return Field<Form>("shownForm"); } }

	public T Field<T>(string name) {
		return (T)type.GetField(name,BindingFlags.Public|BindingFlags.NonPublic|BindingFlags.Instance).GetValue(b);
	}

	/// <summary>A control of the program's forms, by its name without the "__main_" prefix.</summary>
	public T Control<T>(string name) {
		return Field<T>("__main_"+name);
	}

	/// <summary>Runs the action on the UI thread and waits for it.</summary>
	public void Do(Action action) {
		Main.Invoke(action);
	}

	/// <summary>Runs one of the program's subs on the UI thread and waits for it.</summary>
	public void Call(string sub,params object[] args) {
		Do(()=>type.GetMethod(sub,BindingFlags.NonPublic|BindingFlags.Instance).Invoke(b,args));
	}

	IAsyncResult pending;

	/// <summary>Runs the action on the UI thread without waiting, for one that opens a dialog.</summary>
	public void Post(Action action) {
		pending=Main.BeginInvoke(action);
	}

	/// <summary>Waits until the program shows the form of that name.</summary>
	public Form Showing(string name) {
		Form form=Control<Form>(name);
		Wait(()=>Shown==form&&form.Visible);
		Assert.Same(form,Shown);
		return form;
	}

	public void Menu(string name) {
		Post(()=>Control<MenuItem>(name).PerformClick());
	}

	public void Press(string name) {
		Post(()=>Control<Button>(name).PerformClick());
	}

	/// <summary>Clicks a check box as the user does: its tick changes, then its Click runs.</summary>
	public void Tick(string name) {
		CheckBox box=Control<CheckBox>(name);
		Do(()=>typeof(Control).GetMethod("OnClick",BindingFlags.NonPublic|BindingFlags.Instance).Invoke(box,new object[]{EventArgs.Empty}));
	}

	/// <summary>
	/// Waits for a message box, presses its button and gives back its caption once the action that
	/// opened it has returned.
	/// </summary>
	public string Answer(string button) {
		Form box=null;
		Wait(()=>(box=Application.OpenForms.Cast<Form>().FirstOrDefault(f=>f.GetType().Name=="MessageBoxForm"&&f.Visible))!=null);
		Assert.NotNull(box);
		string caption=box.Text;
		box.Invoke(new Action(()=>box.Controls.OfType<Button>().First(c=>c.Text.Replace("&","")==button).PerformClick()));
		Wait(()=>pending.IsCompleted);
		return caption;
	}

	/// <summary>True once the program has ended, within the given time.</summary>
	public bool Ended(int milliseconds=10000) {
		return ui.Join(milliseconds);
	}

	/// <summary>Ends a program that a test left running.</summary>
	public void Stop() {
		if (ui.IsAlive) Post(()=>Main.Close());
		Assert.True(Ended());
	}

	public static void Wait(Func<bool> done) {
		for (int i=0;i<200&&!done();i++) Thread.Sleep(50);
	}
}
