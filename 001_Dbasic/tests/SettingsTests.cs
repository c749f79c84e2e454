/*
 * Tests the settings program end to end. Each test starts it through ProgramRun on a UI thread of
 * its own, drives its menus, buttons and check boxes, then reads the registry, the backup file and
 * the log of started programs to check what it saved and launched. The constructor empties the
 * registry keys, the log and the backup before every test, and Dispose stops a program that a test
 * left running, so tests share no state. Menu and Press post a click without waiting, so a test
 * follows each one with Showing, Answer or Ended before it asserts.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

/// <summary>What the settings program does, driven through its forms, menus and controls.</summary>
public class SettingsTests : IDisposable {
	/// <summary>
	/// S is the key of the program's own settings. P is the key of its pages, which also takes the
	/// Updated flag and per-page subkeys such as Page8.
	/// </summary>
	const string S=ProgramRun.Settings,P=ProgramRun.Pages;
	/// <summary>
	/// Backup is the file that the backup form writes and imports. One test makes a folder of that
	/// name so that writing it fails.
	/// </summary>
	static readonly string Dir=ProgramRun.Dir,Backup=Path.Combine(ProgramRun.Dir,"TWBackup.txt");
	/// <summary>
	/// Set by each test that starts the program, so that Dispose can stop it. It stays null when a
	/// test starts none.
	/// </summary>
	ProgramRun run;

	/// <summary>
	/// xUnit builds a new instance for every test, so this reset runs before each one and values
	/// written by one test cannot reach the next.
	/// </summary>
	public SettingsTests() {
		ProgramRun.Reset();
	}

	/// <summary>
	/// Stop asserts that the program ended within ten seconds, so a program that hangs fails the
	/// test here.
	/// </summary>
	public void Dispose() {
		if (run!=null) run.Stop();
	}

	[Fact]
	public void StartFillsTheFormFromTheRegistry() {
		// Ints are stored as DWords and strings as strings; the program reads both kinds.
		ProgramRun.Set(S,"Code","90210");
		ProgramRun.Set(S,"EnableONOFF",1);
		ProgramRun.Set(S,"ONtime",7);
		ProgramRun.Set(S,"OFFtime",22);
		ProgramRun.Set(S,"usertime",30);
		ProgramRun.Set(S,"userauto",6);
		ProgramRun.Set(S,"Connect",1);
		ProgramRun.Set(S,"Units","F");
		run=new ProgramRun();
		Assert.Same(run.Main,run.Shown);
		Assert.Equal("Setup Options",run.Main.Text);
		Assert.Equal("90210",run.Control<TextBox>("inputlocation").Text);
		Assert.True(run.Control<CheckBox>("enableonoff").Checked);
		Assert.True(run.Control<NumericUpDown>("ontimelist").Enabled);
		Assert.Equal(7m,run.Control<NumericUpDown>("ontimelist").Value);
		Assert.Equal(22m,run.Control<NumericUpDown>("offtimelist").Value);
		Assert.True(run.Control<CheckBox>("autoupdate").Checked);
		Assert.True(run.Control<NumericUpDown>("finterval").Enabled);
		Assert.Equal(30m,run.Control<NumericUpDown>("updateinterval").Value);
		Assert.Equal(6m,run.Control<NumericUpDown>("finterval").Value);
		Assert.True(run.Control<CheckBox>("enableconnect").Checked);
		Assert.True(run.Control<RadioButton>("funits").Checked);
		Assert.False(run.Control<RadioButton>("cunits").Checked);
		// Scaled by 1.0: the controls stand where initialize() put them.
		Assert.Equal(55,run.Control<NumericUpDown>("ontimelist").Top);
		Assert.Equal(230,run.Control<Label>("label9").Width);
	}

	[Fact]
	public void StartReadsMissingAndOtherValuesAsOff() {
		// 2 is neither 0 nor 1, and it reads as off, as a missing value does; usertime 0 likewise
		// leaves auto updates off.
		ProgramRun.Set(S,"EnableONOFF",2);
		ProgramRun.Set(S,"usertime",0);
		// A lowercase "f" still selects cunits, so only the exact "F" selects funits.
		ProgramRun.Set(S,"Units","f");
		run=new ProgramRun();
		Assert.Equal("",run.Control<TextBox>("inputlocation").Text);
		Assert.False(run.Control<CheckBox>("enableonoff").Checked);
		Assert.False(run.Control<NumericUpDown>("offtimelist").Enabled);
		Assert.False(run.Control<CheckBox>("autoupdate").Checked);
		Assert.False(run.Control<NumericUpDown>("updateinterval").Enabled);
		Assert.False(run.Control<CheckBox>("enableconnect").Checked);
		Assert.True(run.Control<RadioButton>("cunits").Checked);
	}

	[Fact]
	public void FirstStartMovesTheInstallerIntoPlgFiles() {
		string installer=Path.Combine(Dir,"ATPluginInstaller.exe"),moved=Path.Combine(Dir,"plgFiles","ATPluginInstaller.exe");
		// The installer is copied from the weather program because every device program is the
		// same recording executable laid out under another name.
		if (!File.Exists(installer)) File.Copy(Path.Combine(Dir,"TitaniumWeather.exe"),installer);
		File.Delete(moved);
		File.WriteAllText(Path.Combine(Dir,"default.plg"),"");
		run=new ProgramRun();
		Assert.False(File.Exists(installer));
		Assert.True(File.Exists(moved));
		Assert.False(File.Exists(Path.Combine(Dir,"default.plg")));
		// The second start finds the installer already moved and must leave it in plgFiles.
		run.Stop();
		run=new ProgramRun();
		Assert.True(File.Exists(moved));
	}

	[Fact]
	public void TickingOnOffTimesEnablesTheTimeSpinners() {
		run=new ProgramRun();
		// Tick raises OnClick, which toggles the box and then runs its _click sub, and that sub
		// sets whether the spinners are enabled.
		run.Tick("enableonoff");
		Assert.True(run.Control<NumericUpDown>("ontimelist").Enabled);
		Assert.True(run.Control<NumericUpDown>("offtimelist").Enabled);
		run.Tick("enableonoff");
		Assert.False(run.Control<NumericUpDown>("ontimelist").Enabled);
		Assert.False(run.Control<NumericUpDown>("offtimelist").Enabled);
	}

	[Fact]
	public void TickingAutoUpdatesEnablesTheIntervalSpinners() {
		run=new ProgramRun();
		run.Tick("autoupdate");
		Assert.True(run.Control<NumericUpDown>("updateinterval").Enabled);
		Assert.True(run.Control<NumericUpDown>("finterval").Enabled);
		run.Tick("autoupdate");
		Assert.False(run.Control<NumericUpDown>("updateinterval").Enabled);
		Assert.False(run.Control<NumericUpDown>("finterval").Enabled);
	}

	[Fact]
	public void DisplayOptionsShowsThePagesAndTheIconSets() {
		// Page1, Page3, Page4 and Page9 turn on summary, forecast and radar, while current and
		// links stay off.
		ProgramRun.Set(P,"Pages","Page1;Page3;Page4;Page9");
		ProgramRun.Set(S,"Icons","Classic");
		run=new ProgramRun();
		run.Menu("displaysetup");
		run.Showing("display");
		Assert.False(run.Main.Visible);
		Assert.True(run.Control<CheckBox>("enablesummary").Checked);
		Assert.False(run.Control<CheckBox>("enablecurrent").Checked);
		Assert.True(run.Control<CheckBox>("enableforecast").Checked);
		Assert.False(run.Control<CheckBox>("enablelinks").Checked);
		Assert.True(run.Control<CheckBox>("enableradar").Checked);
		// The combo's items are full paths, so only their last part is compared. label8 shows the
		// stored Icons value as it stands.
		Assert.Equal(new[]{"Classic","Modern"},IconSets(run).Select(Path.GetFileName).OrderBy(n=>n));
		Assert.Equal("Type of Icons: Classic",run.Control<Label>("label8").Text);
	}

	[Fact]
	public void SetupOptionsReturnsFromDisplayToTheMainForm() {
		run=new ProgramRun();
		run.Menu("displaysetup");
		run.Showing("display");
		run.Menu("displayback");
		run.Showing("mainfrm");
		Assert.False(run.Control<Form>("display").Visible);
	}

	[Fact]
	public void ChoosingAnotherIconSetInstallsItOnSave() {
		ProgramRun.Set(S,"Icons","Classic");
		run=new ProgramRun();
		run.Menu("displaysetup");
		run.Showing("display");
		string modern=IconSets(run).First(n=>n.EndsWith("Modern"));
		ComboBox combo=run.Control<ComboBox>("iconlist");
		// Selecting a set other than the stored one raises SelectedIndexChanged, whose sub updates
		// label8.
		run.Do(()=>combo.SelectedIndex=combo.Items.IndexOf(modern));
		Assert.Equal("Type of Icons: "+modern,run.Control<Label>("label8").Text);
		run.Menu("exitno2");
		Assert.True(run.Ended(20000));
		Assert.Equal("1",ProgramRun.Get(S,"fupdate"));
		Assert.Equal(modern,ProgramRun.Get(S,"Icons"));
		Assert.Equal("1",ProgramRun.Get(P,"Updated"));
		// The programs are started without waiting, so the log can lag behind the end. Runs orders
		// its lines by process id, giving the installer with the set's .plg, then the script, then
		// the refresh tool.
		ProgramRun.Wait(()=>ProgramRun.Runs().Length==3);
		Assert.Equal(new[]{"ATPluginInstaller.exe -i "+modern+".plg","TitaniumWeather.mscr","CHomeRefresh.exe"},ProgramRun.Runs());
	}

	[Fact]
	public void TheStoredIconSetIsSelectedAndSavingItInstallsNothing() {
		// Built with a backslash, as the combo's items are, so the stored value equals one item
		// and is found as the selection.
		string classic=Path.Combine(Dir+@"\plgFiles","Classic");
		ProgramRun.Set(S,"Icons",classic);
		run=new ProgramRun();
		run.Menu("displaysetup");
		run.Showing("display");
		Assert.Equal(classic,run.Control<ComboBox>("iconlist").SelectedItem);
		run.Menu("exitno2");
		Assert.True(run.Ended());
		// An unchanged set leaves fupdate unwritten and starts no program.
		Assert.Null(ProgramRun.Get(S,"fupdate"));
		Assert.Equal(classic,ProgramRun.Get(S,"Icons"));
		Assert.Empty(ProgramRun.Runs());
	}

	[Fact]
	public void ExitWithoutUpdatingSavesEverySetting() {
		ProgramRun.Set(S,"Icons","Classic");
		run=new ProgramRun();
		// Values set in code raise no Click, so no handler runs; exitno saves the controls exactly
		// as they stand.
		run.Do(()=>{
			run.Control<TextBox>("inputlocation").Text="10001";
			run.Control<CheckBox>("enableonoff").Checked=true;
			run.Control<NumericUpDown>("ontimelist").Value=6;
			run.Control<NumericUpDown>("offtimelist").Value=23;
			run.Control<NumericUpDown>("updateinterval").Value=45;
			run.Control<NumericUpDown>("finterval").Value=3;
			run.Control<CheckBox>("enableconnect").Checked=true;
			run.Control<RadioButton>("funits").Checked=true;
			run.Control<CheckBox>("enablecurrent").Checked=true;
			run.Control<CheckBox>("enableradar").Checked=true;
		});
		run.Menu("exitno");
		Assert.True(run.Ended());
		Assert.Equal("10001",ProgramRun.Get(S,"Code"));
		Assert.Equal("1",ProgramRun.Get(S,"EnableONOFF"));
		Assert.Equal("6",ProgramRun.Get(S,"ONtime"));
		Assert.Equal("23",ProgramRun.Get(S,"OFFtime"));
		Assert.Equal("45",ProgramRun.Get(S,"usertime"));
		Assert.Equal("3",ProgramRun.Get(S,"userauto"));
		Assert.Equal("1",ProgramRun.Get(S,"Connect"));
		Assert.Equal("F",ProgramRun.Get(S,"Units"));
		Assert.Equal("Classic",ProgramRun.Get(S,"Icons"));
		// Only current and radar are ticked, and they come out as Page2 and Page9, each preceded
		// by ";".
		Assert.Equal(";Page2;Page9",ProgramRun.Get(P,"Pages"));
		// Page8 gets a CurrentIcon path built from the stored Icons value.
		Assert.Equal(@"\Program Files\TitaniumWeather\Classic\02.png",ProgramRun.Get(P+@"\Page8","CurrentIcon"));
		Assert.Equal("1",ProgramRun.Get(P,"Updated"));
		// exitno writes no forceupdate and starts no program.
		Assert.Null(ProgramRun.Get(S,"forceupdate"));
		Assert.Empty(ProgramRun.Runs());
	}

	[Fact]
	public void ExitAndRunCurrentUpdateStartsTheWeatherProgram() {
		run=new ProgramRun();
		run.Menu("exitcurrent");
		Assert.True(run.Ended());
		// exitcurrent sets forceupdate only and starts just the weather program. Units is saved as
		// "C" when none was stored, and Updated stays unwritten.
		Assert.Equal("1",ProgramRun.Get(S,"forceupdate"));
		Assert.Null(ProgramRun.Get(S,"fupdate"));
		Assert.Equal("C",ProgramRun.Get(S,"Units"));
		Assert.Null(ProgramRun.Get(P,"Updated"));
		ProgramRun.Wait(()=>ProgramRun.Runs().Length==1);
		Assert.Equal(new[]{"TitaniumWeather.exe"},ProgramRun.Runs());
	}

	[Fact]
	public void ExitAndRunFullUpdateFromDisplaySetsBothFlags() {
		run=new ProgramRun();
		run.Menu("displaysetup");
		run.Showing("display");
		// The full-update exit from the display form sets both forceupdate and fupdate.
		run.Menu("exitfull2");
		Assert.True(run.Ended());
		Assert.Equal("1",ProgramRun.Get(S,"forceupdate"));
		Assert.Equal("1",ProgramRun.Get(S,"fupdate"));
		Assert.Equal("C",ProgramRun.Get(S,"Units"));
		ProgramRun.Wait(()=>ProgramRun.Runs().Length==1);
		Assert.Equal(new[]{"TitaniumWeather.exe"},ProgramRun.Runs());
	}

	[Fact]
	public void BackupRestoreOpensTheBackupFormScaledOnceAndCancelReturns() {
		run=new ProgramRun();
		Form backup=run.Control<Form>("form1");
		Button cancel=run.Control<Button>("cancelbackup");
		Rectangle placed=cancel.Bounds;
		// Sized as on a larger screen after the start scaled it: no visit scales it again.
		run.Do(()=>backup.Size=new Size(360,400));
		run.Menu("twbackup");
		run.Showing("form1");
		Assert.Equal("TW Backup",backup.Text);
		run.Press("cancelbackup");
		run.Showing("mainfrm");
		Assert.False(backup.Visible);
		run.Menu("twbackup2");
		run.Showing("form1");
		Assert.Equal(placed,cancel.Bounds);
		// A square form is scaled as a portrait one, by its width over 240.
		run.Do(()=>backup.Size=new Size(480,480));
		// A visit no longer scales the form, so the sub is called directly with the form's dotted
		// name: 480 over 240 gives 2, and every bound of the button doubles.
		run.Call("__autoadjust_run","Main.Form1");
		Assert.Equal(new Rectangle(placed.X*2,placed.Y*2,placed.Width*2,placed.Height*2),cancel.Bounds);
	}

	/// <summary>
	/// Names and Values pair up by index. The backup holds these sixteen values, one per line and
	/// in this order, without their names.
	/// </summary>
	static readonly string[] Names={"usertime","fupdate","nextupdate","Forecast","Links","Summary","Current","Radars","Units","Connect","userauto","ONtime","OFFtime","Code","radar1","EnableONOFF"};
	static readonly string[] Values={"30","1","5","yes","no","yes","no","nexrad","F","1","6","7","22","90210","KOKX","1"};

	[Fact]
	public void BackupWritesTheSixteenStoredValues() {
		for (int i=0;i<16;i++) ProgramRun.Set(S,Names[i],Values[i]);
		run=new ProgramRun();
		run.Menu("twbackup");
		run.Showing("form1");
		run.Press("backup");
		Assert.Equal("Done",run.Answer("OK"));
		// The file holds the values alone, so their order is the only link back to the keys.
		Assert.Equal(Values,File.ReadAllLines(Backup));
	}

	[Fact]
	public void ImportPutsTheSixteenLinesBackIntoTheRegistry() {
		File.WriteAllLines(Backup,Values);
		run=new ProgramRun();
		run.Menu("twbackup2");
		run.Showing("form1");
		run.Press("import");
		Assert.Equal("Done",run.Answer("OK"));
		for (int i=0;i<16;i++) Assert.Equal(Values[i],ProgramRun.Get(S,Names[i]));
	}

	[Fact]
	public void ImportWithoutABackupOrWithABadLineSaysNotFound() {
		run=new ProgramRun();
		run.Menu("twbackup");
		run.Showing("form1");
		run.Press("import");
		Assert.Equal("Error",run.Answer("OK"));
		// With no backup file, nothing is written.
		Assert.Null(ProgramRun.Get(S,"usertime"));
		string[] bad=(string[])Values.Clone();
		// A non-number on the nextupdate line stops the import there: fupdate, read before it, is
		// stored, while nextupdate and Code are not.
		bad[2]="soon";
		File.WriteAllLines(Backup,bad);
		run.Press("import");
		Assert.Equal("Error",run.Answer("OK"));
		Assert.Equal("1",ProgramRun.Get(S,"fupdate"));
		Assert.Null(ProgramRun.Get(S,"nextupdate"));
		Assert.Null(ProgramRun.Get(S,"Code"));
	}

	[Fact]
	public void ClosingTheMainWindowEndsTheProgramAndCleansUp() {
		run=new ProgramRun();
		run.Post(()=>run.Main.Close());
		Assert.True(run.Ended());
		// quitFlag being set and htControls being emptied show that the program's close path ran,
		// and not only that the window closed.
		Assert.True(run.Field<bool>("quitFlag"));
		Assert.Empty(run.Field<System.Collections.Hashtable>("htControls"));
	}

	[Fact]
	public void ClosingAnotherFormsWindowEndsTheProgramToo() {
		run=new ProgramRun();
		run.Menu("displaysetup");
		Form display=run.Showing("display");
		// Closing a form other than the main one closes the main form as well, so the program
		// ends.
		run.Post(()=>display.Close());
		Assert.True(run.Ended());
		Assert.Empty(run.Field<System.Collections.Hashtable>("htControls"));
	}

	[Fact]
	public void AnErrorInASubAsksAndNoEndsTheProgram() {
		// A folder in the backup file's place makes writing fail inside the sub. The error box is
		// answered No, which ends the program.
		Directory.CreateDirectory(Backup);
		run=new ProgramRun();
		run.Menu("twbackup");
		run.Showing("form1");
		run.Press("backup");
		Assert.Equal("Basic4ppc",run.Answer("No"));
		Assert.True(run.Ended());
		Assert.True(run.Field<bool>("quitFlag"));
	}

	/// <summary>
	/// The item strings of the icon combo, read from the test thread.
	/// </summary>
	static string[] IconSets(ProgramRun run) {
		return run.Control<ComboBox>("iconlist").Items.Cast<string>().ToArray();
	}
}
