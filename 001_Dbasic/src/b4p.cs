/*
 * Runs a settings program for a weather display built on Windows Forms. The constructor builds
 * three forms (setup options, display options and a backup form), loads stored registry values
 * into their controls, scales each form's controls once and runs the message loop. Handlers are
 * registered by name in htSubs and objects by name in htControls, and the handlers share state
 * through string fields such as var__main_icons, var__main_updatedicons and var__main_reload. The
 * exit menus write the control values back to the registry, may launch helper programs, and then
 * close the program. The backup form writes sixteen registry values to TWBackup.txt beside the
 * program and restores them in the same order.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Threading;
using System.Globalization;
using System.IO;
using System.Text;
using System.Drawing;
using Dbasic;
using Dbasic.EnhancedControls;
using Timer = System.Windows.Forms.Timer;

namespace Dbasic {
	/// <summary>
	/// Holds the whole program: startup runs inside the constructor. Every sub returns a string,
	/// empty in all the handlers here, so each one fits one of the del0 to del3 delegate shapes.
	/// </summary>
	public class b4p {
		#region globals
		/// <summary>
		/// Closed by __main_exitaction and by ShowError when the user declines to continue; when it
		/// is null, __main_exitaction calls CloseProgram itself instead.
		/// </summary>
		public CEnhancedForm mainForm;
		/// <summary>
		/// Passed to Application.Run at the end of the constructor; if it is still null at that
		/// point, no message loop starts and the program ends.
		/// </summary>
		public CEnhancedForm shownForm;
		/// <summary>
		/// Created first in the constructor, because CloseProgram, AddRuntimeEvent and
		/// __main_app_start use its htShemotAzamim table or its event helper.
		/// </summary>
		public EnhancedControls.CEnhancedObject CEnhancedObject;
		public System.Collections.CaseInsensitiveComparer caseNotCompare;	//for compare use only.
		public System.Collections.Comparer caseCompare;	//for compare use only.
		public CCompareNumbers numbersCompare;	//for compare use only.
		/// <summary>
		/// Set once the program is quitting, either by CloseProgram or by choosing No in ShowError;
		/// from then on ShowError returns true at once and shows no dialog.
		/// </summary>
		public bool quitFlag=false;
		/// <summary>
		/// Helper for file search, launching programs, listing a form's controls and turning
		/// registry objects into strings; created in the constructor with this instance.
		/// </summary>
		Dbasic.Other Other;
		string[] localVars;

		/// <summary>
		/// Fixed en-US culture with user overrides off, used for every number and bool conversion
		/// here, so "." is the decimal separator whatever the device settings are.
		/// </summary>
		public static CultureInfo cul = new CultureInfo ("en-US", false);
		public string dateFormat;
		public string timeFormat;
		/// <summary>
		/// Directory of the running assembly with its file URI prefix removed; every data file,
		/// helper program and backup path in this class is built from it.
		/// </summary>
		public string b4pdir;
		/// <summary>
		/// Holds "true" or "false" as text; it stays "true" unless the "file:\\" prefix was found
		/// on a platform other than Windows CE.
		/// </summary>
		string cPPC;
		public System.Threading.Thread tdRunning;
		public System.Drawing.Color transColor=System.Drawing.Color.Violet;
		public System.Drawing.SolidBrush foreBrush=new System.Drawing.SolidBrush(System.Drawing.Color.Violet);
		/// <summary>
		/// Maps each sub name to its delegate, filled in initialize. Hashtable.Add throws on a
		/// repeated name, so each name can be registered only once.
		/// </summary>
		public System.Collections.Hashtable htSubs=new System.Collections.Hashtable();
		/// <summary>
		/// Maps names to every runtime object, not only controls: forms, menus, the registry
		/// wrapper and the ArrayLists used as arrays. Controls are stored under the same string
		/// that is assigned to their name field.
		/// </summary>
		public System.Collections.Hashtable htControls=new System.Collections.Hashtable();
		public System.Text.ASCIIEncoding ae = new System.Text.ASCIIEncoding();
		public string sender="";
		/// <summary>
		/// Set only by the catch in __main_import_click; the other handlers report through
		/// ShowError instead.
		/// </summary>
		public System.Exception lastError;
		/// <summary>
		/// Open readers and writers by name. The backup and import handlers add their stream under
		/// "_main_c1" and remove it after closing, and CloseProgram closes any stream still listed.
		/// </summary>
		public System.Collections.Hashtable htStreams=new System.Collections.Hashtable();
		System.Random rnd=new System.Random();

		/// <summary>
		/// Delegate shapes for subs taking zero to three string arguments; each shape returns a
		/// string.
		/// </summary>
		public delegate string del0();
		public delegate string del1(string a);
		public delegate string del2(string a,string b);
		public delegate string del3(string a,string b,string c);

		/// <summary>
		/// Controls of the three forms, created in initialize and also stored in htControls under
		/// the same name. Menu fields ending in 2 belong to the Display form, and their handlers
		/// forward to the main form's handlers.
		/// </summary>
		CEnhancedForm __main_mainfrm;
		CEnhancedNumUpDown __main_ontimelist;
		CEnhancedNumUpDown __main_offtimelist;
		CEnhancedLabel __main_label9;
		CEnhancedNumUpDown __main_updateinterval;
		CEnhancedNumUpDown __main_finterval;
		CEnhancedRadioBtn __main_cunits;
		CEnhancedRadioBtn __main_funits;
		CEnhancedLabel __main_label6;
		CEnhancedCheckBox __main_enableconnect;
		CEnhancedLabel __main_label5;
		CEnhancedLabel __main_label4;
		CEnhancedCheckBox __main_autoupdate;
		CEnhancedLabel __main_label3;
		CEnhancedTextBox __main_inputlocation;
		CEnhancedLabel __main_label1;
		CEnhancedLabel __main_label2;
		CEnhancedCheckBox __main_enableonoff;
		CEnhancedMenu __main_displaysetup;
		CEnhancedMenu __main_saveexit;
		CEnhancedMenu __main_exitno;
		CEnhancedMenu __main_exitcurrent;
		CEnhancedMenu __main_exitfull;
		CEnhancedMenu __main_twbackup;
		CEnhancedForm __main_display;
		CEnhancedCombo __main_iconlist;
		CEnhancedCheckBox __main_enableradar;
		CEnhancedLabel __main_label8;
		CEnhancedLabel __main_label7;
		CEnhancedCheckBox __main_enablelinks;
		CEnhancedCheckBox __main_enableforecast;
		CEnhancedCheckBox __main_enablecurrent;
		CEnhancedCheckBox __main_enablesummary;
		CEnhancedMenu __main_displayback;
		CEnhancedMenu __main_saveexit2;
		CEnhancedMenu __main_exitno2;
		CEnhancedMenu __main_exitcurrent2;
		CEnhancedMenu __main_exitfull2;
		CEnhancedMenu __main_twbackup2;
		CEnhancedForm __main_form1;
		CEnhancedButton __main_cancelbackup;
		CEnhancedButton __main_import;
		CEnhancedButton __main_backup;
		/// <summary>
		/// Registry wrapper, created in __main_app_start rather than in initialize, so any handler
		/// that uses it depends on startup having run first.
		/// </summary>
		Registry.Registry __main_reg;
		
		
		//global variables start
		string[] var__main_args;
		/// <summary>
		/// Raw usertime value read at start; "0" or an empty value leaves auto updates unchecked.
		/// </summary>
		string var__main_auto="";
		/// <summary>
		/// "false" at start and "true" once the icon combo selection changes to a different name;
		/// __main_exitaction then installs the chosen set.
		/// </summary>
		string var__main_updatedicons="";
		/// <summary>
		/// "false" from _globals and "true" after the current or full update handlers; it decides
		/// whether __main_exitaction launches the main program or only writes the Updated flag.
		/// </summary>
		string var__main_reload="";
		/// <summary>
		/// Name of the chosen icon set: read from the registry in __main_displaysettings, replaced
		/// by the combo selection and written back on exit.
		/// </summary>
		string var__main_icons="";
		/// <summary>
		/// Set to "0" when auto updates are unchecked.
		/// </summary>
		string var__main_newcinterval="";
		string var__main_units="";
		string var__main_currinterval="";
		string var__main_newofftime="";
		string var__main_offtime="";
		string var__main_foreinterval="";
		string var__main_location="";
		string var__main_connect="";
		string var__main_ontime="";
		/// <summary>
		/// Array of control names returned by GetControls, held as object and cast to string[] at
		/// each use; _globals starts it as a one-element array.
		/// </summary>
		object var__autoadjust_x;
		string var__main_newfinterval="";
		string var__main_newontime="";
		object var__main_options;
		/// <summary>
		/// String array from splitting the stored pages value on ";", held as object; it starts
		/// empty.
		/// </summary>
		object var__main_pages;
		//global variables end
		
		//local variables start
		int err__main_import_click;
		//local variables end

		#endregion
		#region Main
		static void Main(string[] args) {
			// The whole program runs inside this constructor call, message loop included, so Main
			// returns only after the program has ended.
			new b4p(args);
		}

		#endregion
		#region sub routines

		#region b4p routines

		
		/// <summary>
		/// Routes a runtime event to the control itself when it implements IEnhancedControl, and
		/// otherwise hands the object and its name to CEnhancedObject.
		/// </summary>
		private void AddRuntimeEvent(string name,string eventName,string subName) {
			if(htControls[name] is IEnhancedControl) {
				((IEnhancedControl)htControls[name]).AddRunTimeEvent(eventName,subName);
				return;
			}
			CEnhancedObject.AddRunTimeEvent(htControls[name],name,eventName,subName);
		}
		/// <summary>
		/// Equality for values kept as strings, where an empty string counts as zero on either
		/// side: ("", "0") and ("0", "") are equal, while ("", "00") is not.
		/// </summary>
		public bool CompareEqual(string lSide,string rSide)
		{
			if ((lSide==""&&rSide=="0")||(lSide=="0"&&rSide=="")) return true;
			return (lSide==rSide);
		}	

		/// <summary>
		/// One-sided variant: only an empty left side matches a right side of "0".
		/// LCompareEqual("", "0") is true and LCompareEqual("0", "") is false; the handlers use it
		/// so a missing registry value reads as zero.
		/// </summary>
		public bool LCompareEqual(string lSide,string rSide)
		{
			if ((lSide==""&&rSide=="0"))  return true;

			return (lSide==rSide);
		}
		/// <summary>
		/// Mirror of LCompareEqual: "0" on the left matches an empty right side, but not the other
		/// way round.
		/// </summary>
		public bool RCompareEqual(string lSide,string rSide)
		{
			if (lSide=="0"&&rSide=="")  return true;
			return (lSide==rSide);
		}	

		/// <summary>
		/// Reports an exception caught in a sub and asks whether to go on. It returns true when the
		/// program is quitting, either already or because the user chose No, and false when work
		/// continues.
		/// </summary>
		public bool ShowError(Exception ex,string subName)
		{
			Cursor.Current=Cursors.Default;
			// Once quitFlag is set, errors are dropped without any dialog.
			if (quitFlag) return true;
			// Enabled timers found in htControls are stopped while the dialog is open and
			// remembered here, so only those are restarted afterwards; timers that were already
			// off stay off.
			ArrayList timers=new ArrayList();
			foreach (DictionaryEntry DE in htControls){
				object o=DE.Value;
				if (o is Timer && ((Timer)o).Enabled){
					((Timer)o).Enabled=false;
					timers.Add(o);
				}
			}
			// Choosing No sets quitFlag before closing mainForm, so errors raised during the close
			// return quietly; the paused timers stay stopped.
			if (System.Windows.Forms.MessageBox.Show("An error occurred on sub "+subName+".\r\n\r\n"+ex.Message+"\r\nContinue?","Basic4ppc",MessageBoxButtons.YesNo,MessageBoxIcon.Hand)==DialogResult.No)	{
				quitFlag=true;
				if (mainForm!=null)
					mainForm.Close();
				return true;
			}
			foreach(Timer t in timers) t.Enabled=true;
			return false;
		}

		#endregion

		#region program routines

		/// <summary>
		/// Shuts everything down: it sets quitFlag so later errors stay silent, closes all open
		/// streams, then closes, stops or disposes each object in htControls and empties both
		/// tables.
		/// </summary>
		public void CloseProgram(){
			quitFlag=true;
			shownForm=null;
			// The name table in CEnhancedObject is emptied first; __main_app_start adds the
			// registry wrapper to it.
			if (CEnhancedObject.htShemotAzamim!=null) CEnhancedObject.htShemotAzamim.Clear();
			// Every entry in htStreams must implement IStream for this cast; each stream is closed
			// before the table is cleared.
			foreach(DictionaryEntry d in htStreams){
				((IStream)d.Value).Close();
			}
			htStreams.Clear();
			foreach(DictionaryEntry d in htControls){
				object o=d.Value;
				// Forms other than mainForm are closed here, and timers are stopped before they
				// are disposed.
				if (o is CEnhancedForm && o!=mainForm)
					((CEnhancedForm)o).Close();
				else if (o is Timer)
					((Timer)o).Enabled=false;
				// Dispose runs for every IDisposable entry, mainForm included when it is stored
				// here; the exclusion above applies only to Close. Exceptions from Dispose are
				// swallowed, so one failing object does not stop the rest.
				try{
					if (o!=null && o is IDisposable)
						((IDisposable)o).Dispose();
				}
				catch{}
			}
			htControls.Clear();
			// Forces a garbage collection once the table references have been dropped.
			System.GC.Collect();
			Cursor.Current=Cursors.Default;
		}
			
  		#endregion
		#endregion
		#region Subs
		#region Form Main.MainFrm contents


		
		#endregion
		#region Startup Subroutine

		/// <summary>
		/// Startup order matters: CEnhancedObject and Other come first because __main_app_start
		/// uses both, b4pdir is set before any file path is built, initialize creates the subs and
		/// controls that the startup sub fills, and Application.Run comes last.
		/// </summary>
		public b4p(string[] args) {
			try{
				CEnhancedObject=new EnhancedControls.CEnhancedObject(this);
				Other=new Dbasic.Other(this);
				this.dateFormat="MM/dd/yyyy";
				this.timeFormat="HH:mm";
				this.tdRunning=Thread.CurrentThread;
				// GetDirectoryName on the CodeBase URI keeps the scheme at the front of the
				// result, which the following steps strip.
				this.b4pdir=Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase);
				this.cPPC="true";
				// "file:\\" is 6 characters long, so Remove(0,6) leaves the bare path. The
				// platform check runs only when that prefix was present. Where the directory
				// reads "file:/..." (Mono on Linux), the 5 characters of "file:" are removed.
				if (b4pdir.StartsWith("file:\\")) {
					b4pdir=b4pdir.Remove(0,6);
					if (Environment.OSVersion.Platform!=PlatformID.WinCE) cPPC="false";
				}
				else if (b4pdir.StartsWith("file:")) b4pdir=b4pdir.Remove(0,5);

				var__main_args=args;
				// initialize must run before _globals and __main_app_start, because it registers
				// every sub and creates every control that those subs touch.
				initialize();
				_globals();
				__main_app_start();
				// Application.Run blocks until that form closes; with no form set there is no
				// message loop and the constructor returns.
				if (shownForm!=null) Application.Run(shownForm);
			}catch(Exception ex){
				MessageBox.Show("Error loading program.\n"+ex.Message,"Basic4ppc",MessageBoxButtons.OK,MessageBoxIcon.Hand,MessageBoxDefaultButton.Button1);
			}
		}


		/// <summary>
		/// Gives the shared fields their starting values after initialize. With var__main_reload at
		/// "false", __main_exitaction writes the Updated flag unless an update-and-exit handler has
		/// set it to "true".
		/// </summary>
		private string _globals() {
			// A one-element array until __autoadjust_run replaces it with the control names.
			var__autoadjust_x=new string [1];
			var__main_options=new string [0];
			var__main_pages=new string [0];
			var__main_reload="false";
			
			return "";
		}

		#endregion
		#region Form Main.MainFrm Subroutine
		/// <summary>
		/// Enables the on and off time boxes exactly when the on/off check box is checked.
		/// __main_app_start calls it after setting Checked from the registry, so the boxes match
		/// the stored state from the start.
		/// </summary>
		private string __main_enableonoff_click() {
			string ret="";
			try {
				// bool.ToString gives "True"; lowering both sides turns this into a plain test of
				// Checked.
				if (__main_enableonoff.Checked.ToString(cul).ToLower(cul)==("true".ToLower(cul))){
					__main_ontimelist.Enabled=bool.Parse("true".ToLower(cul));
					__main_offtimelist.Enabled=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_ontimelist.Enabled=bool.Parse("false".ToLower(cul));
					__main_offtimelist.Enabled=bool.Parse("false".ToLower(cul));
				}
				

				ret="";
			}catch(Exception ex){
				ShowError(ex,"__main_enableonoff_click");
				ret="";
			}  
			return ret;
		}
	
		#endregion
		#region Form Main.Form1 contents


		#endregion
		#region Form Main.Form1 Subroutine


		/// <summary>
		/// Returns from the backup form to the main form without touching any file or registry
		/// value.
		/// </summary>
		private string __main_cancelbackup_click() {
			try {
				__main_mainfrm.show();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_cancelbackup_click");return "";}  
		}

		/// <summary>
		/// Scales the child controls of one form by a factor taken from the form's current width.
		/// The form and each of its controls are looked up in htControls under an underscore plus
		/// the lowercased FixRuntimeControlName result.
		/// </summary>
		private string __autoadjust_run(string var__autoadjust_formname) {
			string index="";
			string xScale="";
			string yScale="";
			double var__autoadjust_loop;
			double var__autoadjust_loop2;
			string ret;
			try {
				// In portrait (height greater than or equal to width, a square form too) the factor
				// is width/240, rounded to one decimal. For example, a width of 480 gives 2.0 and a
				// width of 240 gives 1.0.
				if (double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(var__autoadjust_formname,"autoadjust").ToLower(cul)]).Height.ToString(cul),cul)>=double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(var__autoadjust_formname,"autoadjust").ToLower(cul)]).Width.ToString(cul),cul)){
					xScale=Math.Round((double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(var__autoadjust_formname,"autoadjust").ToLower(cul)]).Width.ToString(cul),cul)/240),1).ToString(cul);
					yScale=xScale;
				}
				else if (double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(var__autoadjust_formname,"autoadjust").ToLower(cul)]).Width.ToString(cul),cul)>double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(var__autoadjust_formname,"autoadjust").ToLower(cul)]).Height.ToString(cul),cul)){
					xScale=Math.Round((double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(var__autoadjust_formname,"autoadjust").ToLower(cul)]).Width.ToString(cul),cul)/320),1).ToString(cul);
					yScale=xScale;
				}

				// GetControls returns the names of the form's controls, which the loop below
				// indexes as string[].
				var__autoadjust_x=this.Other.GetControls("autoadjust",var__autoadjust_formname);
				index="0";
				// The loop runs from 0 to GetUpperBound(0); an empty array has an upper bound of
				// -1, so no control is touched.
				var__autoadjust_loop=double.Parse((((Array)var__autoadjust_x).GetUpperBound(0).ToString(cul)),cul);
				var__autoadjust_loop2=double.Parse(index,cul);
				// Top and Height scale by yScale, Left and Width by xScale; the two are equal, so
				// proportions stay the same. Each result is rounded to one decimal and then cast
				// to int, which drops the fraction: Top 55 at factor 1.5 gives 82.5, stored as 82.
				while(var__autoadjust_loop2<=var__autoadjust_loop){
					((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Top=(int)Math.Round((double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Top.ToString(cul),cul)*(yScale==""?0d:double.Parse(yScale,cul))),1);
					((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Left=(int)Math.Round((double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Left.ToString(cul),cul)*(xScale==""?0d:double.Parse(xScale,cul))),1);
					((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Height=(int)Math.Round((double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Height.ToString(cul),cul)*(yScale==""?0d:double.Parse(yScale,cul))),1);
					((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Width=(int)Math.Round((double.Parse(((Control)htControls["_"+Dbasic.Other.FixRuntimeControlName(((string[])var__autoadjust_x)[(int)(index==""?0d:double.Parse(index,cul))],"autoadjust").ToLower(cul)]).Width.ToString(cul),cul)*(xScale==""?0d:double.Parse(xScale,cul))),1);
					double next;
					// index holds the loop counter as text and is parsed back to pick the next
					// name.
					index=(next=(var__autoadjust_loop2+=1)).ToString(cul);
				}
				ret="";
			}catch(Exception ex){ShowError(ex,"__autoadjust_run");ret="";}  
			return ret;
		}
		/// <summary>
		/// Lets the Display form's menu run the same full update and exit as the main form's menu.
		/// </summary>
		private string __main_exitfull2_click() {
			try {
				__main_exitfull_click();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_exitfull2_click");return "";}  
		}

		/// <summary>
		/// Enables the update and forecast interval boxes exactly when auto updates are checked;
		/// unchecking also sets var__main_newcinterval to "0".
		/// </summary>
		private string __main_autoupdate_click() {
			string ret="";
			try {
				if (__main_autoupdate.Checked.ToString(cul).ToLower(cul)==("true".ToLower(cul))){
					__main_updateinterval.Enabled=bool.Parse("true".ToLower(cul));
					__main_finterval.Enabled=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_updateinterval.Enabled=bool.Parse("false".ToLower(cul));
					__main_finterval.Enabled=bool.Parse("false".ToLower(cul));
					var__main_newcinterval="0";
				}
				

				ret="";
			}catch(Exception ex){
				ShowError(ex,"__main_autoupdate_click");
				ret="";
			}  
			return ret;
		}

		/// <summary>
		/// Shows the backup form, which app_start has scaled once.
		/// </summary>
		private string __main_twbackup_click() {
			try {
				__main_form1.show();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_twbackup_click");return "";}  
		}
	
		/// <summary>
		/// Fills the icon combo from the .plg files in the plgFiles folder under b4pdir and selects
		/// the stored icon set. The ArrayList is registered in htControls first, FileSearch fills
		/// it by name, and the loop turns each full path into a bare set name in place.
		/// </summary>
		private string __main_iconpopulate() {
			string index="";
			string fileout="";
			string arrname="";
			string shortfilename="";
			ArrayList availableIcons;
			string availableIcons1;
			double var__main_iconpopulate_dircount;
			double var__main_iconpopulate_loop1;
			string ret;
			try {
				availableIcons=new ArrayList();
				availableIcons1="_"+Dbasic.Other.FixRuntimeControlName("availableIcons","main").ToLower(cul);
				htControls.Remove(availableIcons1);
				htControls.Add(availableIcons1,availableIcons);
				// The combo is emptied too, so each visit lists the names once.
				__main_iconlist.Items.Clear();
				// FileSearch gets the list's htControls key as a string and fills the list stored
				// under it; the loop reads the list back through the same key.
				this.Other.FileSearch("__main_availableicons",b4pdir+"\\plgFiles","*.plg").ToString(cul);
				arrname="0";
				// Count minus one is the last index; with no .plg files it is -1 and the loop body
				// never runs.
				var__main_iconpopulate_dircount=double.Parse(((ArrayList)htControls["__main_availableicons"]).Count.ToString(cul),cul)-1;
				var__main_iconpopulate_loop1=double.Parse(arrname,cul);
				while(var__main_iconpopulate_loop1<=var__main_iconpopulate_dircount){
					// ".plg" is removed, and the next line strips a fixed install folder prefix: a
					// file in that folder named Blue.plg ends up as "Blue".
					shortfilename=((ArrayList)htControls["__main_availableicons"])[(int)(arrname==""?0d:double.Parse(arrname,cul))].ToString().Replace(".plg","");
					fileout=shortfilename.Replace("\\Program Files\\TitaniumWeather\\plgFiles\\","");
					((ArrayList)htControls["__main_availableicons"]).RemoveAt((int)(arrname==""?0d:double.Parse(arrname,cul)));
					((ArrayList)htControls["__main_availableicons"]).Insert((int)(arrname==""?0d:double.Parse(arrname,cul)),fileout);
					__main_iconlist.Items.Add(fileout);
					double next;
					arrname=(next=(var__main_iconpopulate_loop1+=1)).ToString(cul);;
				}
				// IndexOf gives -1 when the stored set is not among the files, and that -1 goes
				// straight into SelectedIndex.
				index=((ArrayList)htControls["__main_availableicons"]).IndexOf(var__main_icons).ToString(cul);
				__main_iconlist.SelectedIndex=(int)(index==""?0d:double.Parse(index,cul));

				ret="";
			}catch(Exception ex){ShowError(ex,"__main_iconpopulate");ret="";}  
			return ret;
		}
		/// <summary>
		/// Full update exit: raises both the forceupdate and fupdate flags, marks a reload, then
		/// runs the common exit.
		/// </summary>
		private string __main_exitfull_click() {
			try {
				// Both flags are written before __main_exitaction, so they are already stored when
				// it launches the main program.
				__main_reg.SetDWordValue("Software\\TitaniumWeather","forceupdate",1);
				__main_reg.SetDWordValue("Software\\TitaniumWeather","fupdate",1);
				var__main_reload="true";
				__main_exitaction();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_exitfull_click");return "";}  
		}

		/// <summary>
		/// Writes sixteen registry values, one per line, to TWBackup.txt in b4pdir, overwriting any
		/// earlier file. The line order is the file format: __main_import_click reads the lines
		/// back in exactly this order, so both lists must change together.
		/// </summary>
		private string __main_backup_click() {
			string radarnexrad="";
			string enableonoff="";
			string forecast="";
			string todaytime="";
			string nextupdate="";
			string userauto="";
			string location="";
			string radar1="";
			string links="";
			string current="";
			string summary="";
			string fupdate="";
			try {
				// Hashtable.Add throws when "_main_c1" is already present, so the stream has to be
				// closed and removed before the next backup or import; the block further down does
				// that.
				htStreams.Add("_main_c1",new CStreamWriter(Path.Combine(b4pdir, "TWBackup.txt"),false,Encoding.UTF8));
				// Each value is read through GetStringFromObject into a string. Units, connect, on
				// time and off time go into the shared fields, replacing the values loaded at
				// start.
				todaytime=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","usertime"));
				fupdate=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","fupdate"));
				nextupdate=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","nextupdate"));
				forecast=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Forecast"));
				links=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Links"));
				summary=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Summary"));
				current=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Current"));
				radarnexrad=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Radars"));
				var__main_units=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Units"));
				var__main_connect=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Connect"));
				userauto=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","userauto"));
				var__main_ontime=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","ONtime"));
				var__main_offtime=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","OFFtime"));
				location=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Code"));
				radar1=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","radar1"));
				enableonoff=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","EnableONOFF"));
				((StreamWriter)htStreams["_main_c1"]).WriteLine(todaytime);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(fupdate);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(nextupdate);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(forecast);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(links);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(summary);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(current);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(radarnexrad);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(var__main_units);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(var__main_connect);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(userauto);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(var__main_ontime);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(var__main_offtime);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(location);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(radar1);
				((StreamWriter)htStreams["_main_c1"]).WriteLine(enableonoff);
				// The writer is closed and its entry removed, which frees the key for the next
				// backup or import.
				if (htStreams.Contains("_main_c1")){
					((IStream)htStreams["_main_c1"]).Close();
					htStreams.Remove("_main_c1");
					System.GC.Collect();
				}
				((int)System.Windows.Forms.MessageBox.Show("TWBackup.txt file saved.","Done",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Question,System.Windows.Forms.MessageBoxDefaultButton.Button1)).ToString(cul);
				return "";
			}catch(Exception ex){ShowError(ex,"__main_backup_click");return "";}  
		}

		/// <summary>
		/// Returns from the Display form to the main form; choices made there stay in the controls
		/// until an exit writes them.
		/// </summary>
		private string __main_displayback_click() {
			try {
				__main_mainfrm.show();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_displayback_click");return "";}  
		}

		/// <summary>
		/// Loads page and icon settings for the Display form. The stored pages value is split on
		/// ";" into an ArrayList, and each check box is set from whether its page name is present.
		/// </summary>
		private string __main_displaysettings() {
			string index="";
			string enabledpg="";
			string pg="";
			ArrayList enabledpages;
			string enabledpages1;
			double var__main_displaysettings_strcnt;
			double var__main_displaysettings_loop1;
			string ret;
			try {
				enabledpages=new ArrayList();
				enabledpages1="_"+Dbasic.Other.FixRuntimeControlName("enabledpages","main").ToLower(cul);
				htControls.Remove(enabledpages1);
				htControls.Add(enabledpages1,enabledpages);
				enabledpg=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\Microsoft\\CHome\\TitaniumWeather","Pages"));
				// "Page1;Page2;Page9" splits into three names; a value such as ";Page2" gives an
				// empty first name that matches no box, and an empty value splits into one empty
				// name, so every box ends up unchecked.
				var__main_pages=enabledpg.Split(";".ToCharArray());
				pg="0";
				var__main_displaysettings_strcnt=double.Parse(((Array)var__main_pages).GetUpperBound(0).ToString(cul),cul);
				var__main_displaysettings_loop1=double.Parse(pg,cul);
				while(var__main_displaysettings_loop1<=var__main_displaysettings_strcnt){
					((ArrayList)htControls["__main_enabledpages"]).Add(((string[])var__main_pages)[(int)(pg==""?0d:double.Parse(pg,cul))]);
					double next;
					pg=(next=(var__main_displaysettings_loop1+=1)).ToString(cul);;
				}
				// IndexOf is -1 when the page is missing, which makes !LCompareEqual(index, "-1")
				// false. A page found at index 0 gives "0", which does not equal "-1", so the
				// first position counts as present.
				index=((ArrayList)htControls["__main_enabledpages"]).IndexOf("Page1").ToString(cul);
				if ((((!LCompareEqual(index,(-1).ToString(cul)))).ToString(cul).ToLower(cul)).ToLower(cul)==("true".ToLower(cul))){
					__main_enablesummary.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enablesummary.Checked=bool.Parse("false".ToLower(cul));
				}
				index=((ArrayList)htControls["__main_enabledpages"]).IndexOf("Page2").ToString(cul);
				if ((((!LCompareEqual(index,(-1).ToString(cul)))).ToString(cul).ToLower(cul)).ToLower(cul)==("true".ToLower(cul))){
					__main_enablecurrent.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enablecurrent.Checked=bool.Parse("false".ToLower(cul));
				}
				index=((ArrayList)htControls["__main_enabledpages"]).IndexOf("Page3").ToString(cul);
				if ((((!LCompareEqual(index,(-1).ToString(cul)))).ToString(cul).ToLower(cul)).ToLower(cul)==("true".ToLower(cul))){
					__main_enableforecast.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enableforecast.Checked=bool.Parse("false".ToLower(cul));
				}
				// Only Page3 is tested for the forecast box, while __main_exitaction writes Page3
				// to Page7 for it.
				index=((ArrayList)htControls["__main_enabledpages"]).IndexOf("Page8").ToString(cul);
				if ((((!LCompareEqual(index,(-1).ToString(cul)))).ToString(cul).ToLower(cul)).ToLower(cul)==("true".ToLower(cul))){
					__main_enablelinks.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enablelinks.Checked=bool.Parse("false".ToLower(cul));
				}
				index=((ArrayList)htControls["__main_enabledpages"]).IndexOf("Page9").ToString(cul);
				if ((((!LCompareEqual(index,(-1).ToString(cul)))).ToString(cul).ToLower(cul)).ToLower(cul)==("true".ToLower(cul))){
					__main_enableradar.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enableradar.Checked=bool.Parse("false".ToLower(cul));
				}
				// The icon set name is read here, and __main_iconpopulate later selects it in the
				// combo.
				var__main_icons=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Icons"));
				__main_label8.Text="Type of Icons: "+var__main_icons;
				ret="";
			}catch(Exception ex){ShowError(ex,"__main_displaysettings");ret="";}  
			return ret;
		}

		/// <summary>
		/// Common exit: copies every control value into the registry, rebuilds the pages list,
		/// installs a new icon set when the selection changed, then either launches the main
		/// program or flags the pages as updated, and closes.
		/// </summary>
		private string __main_exitaction() {
			string pages="";
			string enableonoff="";
			string ret;
			try {
				var__main_location=__main_inputlocation.Text;
				enableonoff="0";
				if (__main_enableonoff.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					enableonoff="1";
				}
				__main_reg.SetStringValue("Software\\TitaniumWeather","Code",var__main_location);
				// The "0" or "1" text is parsed to a number for the DWORD.
				__main_reg.SetDWordValue("Software\\TitaniumWeather","EnableONOFF",(int)(enableonoff==""?0d:double.Parse(enableonoff,cul)));
				// The NumericUpDown values are decimals; the casts to double and then to int drop
				// any fraction.
				__main_reg.SetDWordValue("Software\\TitaniumWeather","ONtime",(int)((double)__main_ontimelist.Value));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","OFFtime",(int)((double)__main_offtimelist.Value));
				// The update interval box is stored as usertime and the forecast interval box as
				// userauto, the same names __main_app_start reads them from.
				__main_reg.SetDWordValue("Software\\TitaniumWeather","usertime",(int)((double)__main_updateinterval.Value));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","userauto",(int)((double)__main_finterval.Value));
				var__main_connect="0";
				if (__main_enableconnect.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					var__main_connect="1";
				}
				__main_reg.SetDWordValue("Software\\TitaniumWeather","Connect",(int)(var__main_connect==""?0d:double.Parse(var__main_connect,cul)));
				// Units default to "F" and become "C" only when the Celsius button is checked.
				var__main_units="F";
				if (__main_cunits.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					var__main_units="C";
				}
				__main_reg.SetStringValue("Software\\TitaniumWeather","Units",var__main_units);
				__main_reg.SetStringValue("Software\\TitaniumWeather","Icons",var__main_icons);
				// Pages are joined with leading semicolons: summary off with current and links on
				// gives ";Page2;Page8", and the forecast box adds five pages at once. The empty
				// first name from that split matches no check box in __main_displaysettings.
				pages="";
				if (__main_enablesummary.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					pages="Page1";
				}
				if (__main_enablecurrent.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					pages=pages+";Page2";
				}
				if (__main_enableforecast.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					pages=pages+";Page3;Page4;Page5;Page6;Page7";
				}
				if (__main_enablelinks.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					pages=pages+";Page8";
				}
				if (__main_enableradar.Checked.ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					pages=pages+";Page9";
				}
				// The pages list is stored under a different key path from the other settings, the
				// same path that __main_displaysettings reads.
				__main_reg.SetStringValue("Software\\Microsoft\\CHome\\TitaniumWeather","Pages",pages);
				// The icon path is a fixed install folder plus the set name plus 02.png, written
				// whether or not the set changed.
				__main_reg.SetStringValue("Software\\Microsoft\\CHome\\TitaniumWeather\\Page8","CurrentIcon","\\Program Files\\TitaniumWeather\\"+var__main_icons+"\\02.png");
				// Runs only after the combo selection changed to another name: it sets fupdate,
				// runs the installer with "-i" and the chosen .plg, starts the two other helpers
				// from b4pdir, and then the UI thread sleeps 5000 ms before the next step.
				if (LCompareEqual(var__main_updatedicons,"true")){
					__main_reg.SetDWordValue("Software\\TitaniumWeather","fupdate",1);
					this.Other.Shell(b4pdir+"\\plgFiles\\ATPluginInstaller.exe","-i "+var__main_icons+".plg");
					this.Other.Shell(b4pdir+"\\TitaniumWeather.mscr","");
					this.Other.Shell(b4pdir+"\\CHomeRefresh.exe","");
					System.Threading.Thread.Sleep(5000);
				}
				// reload is "true" after the current or full update handlers, which launch the
				// main program. Otherwise Updated is written 0 and then 1: it ends at 1, but it is
				// changed by at least one write even when it already was 1.
				if (LCompareEqual(var__main_reload,"true")){
					this.Other.Shell(b4pdir+"\\TitaniumWeather.exe","");
				}
				else {
					__main_reg.SetDWordValue("Software\\Microsoft\\CHome\\TitaniumWeather","Updated",0);
					__main_reg.SetDWordValue("Software\\Microsoft\\CHome\\TitaniumWeather","Updated",1);
				}
				// mainForm may be null; CloseProgram then runs directly and releases the streams
				// and controls.
				if (mainForm!=null) mainForm.Close();
				else CloseProgram();

				ret="";
			}catch(Exception ex){
				ShowError(ex,"__main_exitaction");
				ret="";
			}  
			return ret;
		}
  
		/// <summary>
		/// Startup sub: tidies files left in b4pdir, creates the registry wrapper and the option
		/// lists, and loads each stored setting into the main form. It then loads the display
		/// settings, scales the forms and shows the main form.
		/// </summary>
		private string __main_app_start() {
			string testsoft="";
			ArrayList optionsnames;
			string optionsnames1;
			ArrayList optionsvalues;
			string optionsvalues1;
			string ret;
			try {
				// Path.Combine returns its second argument unchanged when that argument is rooted,
				// so this checks the fixed startup path itself and not a path under b4pdir.
				if (File.Exists(Path.Combine(b4pdir,"\\Windows\\StartUp\\Mortscript.lnk")).ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					File.Delete(Path.Combine(b4pdir,"\\Windows\\StartUp\\Mortscript.lnk"));
				}
				// When the installer still sits directly in b4pdir, default.plg is deleted and the
				// installer is copied into plgFiles, replacing any older copy, then removed from
				// b4pdir. File.Delete does nothing when the file is missing.
				if (File.Exists(Path.Combine(b4pdir,b4pdir+"\\ATPluginInstaller.exe")).ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					File.Delete(Path.Combine(b4pdir,b4pdir+"\\default.plg"));
					File.Copy(Path.Combine(b4pdir,b4pdir+"\\ATPluginInstaller.exe"),Path.Combine(b4pdir,b4pdir+"\\plgFiles\\ATPluginInstaller.exe"),true);
					File.Delete(Path.Combine(b4pdir,b4pdir+"\\ATPluginInstaller.exe"));
				}
				// Cleared at every start, so only a selection change made in this run installs
				// icons on exit.
				var__main_updatedicons="false";
				optionsnames=new ArrayList();
				optionsnames1="_"+Dbasic.Other.FixRuntimeControlName("optionsnames","main").ToLower(cul);
				htControls.Remove(optionsnames1);
				htControls.Add(optionsnames1,optionsnames);
				optionsvalues=new ArrayList();
				optionsvalues1="_"+Dbasic.Other.FixRuntimeControlName("optionsvalues","main").ToLower(cul);
				htControls.Remove(optionsvalues1);
				htControls.Add(optionsvalues1,optionsvalues);
				// Any earlier registry entry is removed first, so the Add below cannot throw on a
				// duplicate key.
				htControls.Remove("__main_reg");
				__main_reg=new Registry.Registry();
				htControls.Add("__main_reg",__main_reg);
				if(!CEnhancedObject.htShemotAzamim.Contains(__main_reg))CEnhancedObject.htShemotAzamim.Add(__main_reg,"__main_reg");
				// Every GetValue and Set call after this works under the root key chosen here.
				__main_reg.RootKey(2147483650u);
				var__main_location=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Code"));
				__main_inputlocation.Text=var__main_location;
				// Only "1" checks the box; an empty or any other value leaves it unchecked.
				testsoft=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","EnableONOFF"));
				if (LCompareEqual(testsoft,"1")){
					__main_enableonoff.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enableonoff.Checked=bool.Parse("false".ToLower(cul));
				}
				// Called explicitly so that the time boxes' Enabled state follows the Checked
				// value just set.
				__main_enableonoff_click();
				var__main_ontime=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","ONtime"));
				var__main_offtime=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","OFFtime"));
				// Minimum drops to -1 before Value is set, so a stored -1 lies inside the range,
				// and empty values become 0. The maxima from initialize stay at 100 for on time
				// and 24 for off time.
				__main_ontimelist.Minimum=new Decimal(-1);
				__main_offtimelist.Minimum=new Decimal(-1);
				__main_ontimelist.Value=(int)((var__main_ontime==""?0d:double.Parse(var__main_ontime,cul)));
				__main_offtimelist.Value=(int)((var__main_offtime==""?0d:double.Parse(var__main_offtime,cul)));
				var__main_auto=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","usertime"));
				// LCompareEqual treats an empty usertime as "0", so a missing value and 0 both
				// leave auto updates unchecked; any other value, "30" for example, checks the box.
				if ((((!LCompareEqual(var__main_auto,"0"))).ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul)))){
					__main_autoupdate.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_autoupdate.Checked=bool.Parse("false".ToLower(cul));
				}
				// Sets the interval boxes' Enabled state before their values are loaded.
				__main_autoupdate_click();
				var__main_foreinterval=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","userauto"));
				// The arrows step the update interval by 15, up to the maximum of 360 set in
				// initialize.
				__main_updateinterval.Increment=new Decimal(15);
				__main_updateinterval.Value=(int)((var__main_auto==""?0d:double.Parse(var__main_auto,cul)));
				__main_finterval.Value=(int)((var__main_foreinterval==""?0d:double.Parse(var__main_foreinterval,cul)));
				var__main_connect=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Connect"));
				if (LCompareEqual(var__main_connect,"1")){
					__main_enableconnect.Checked=bool.Parse("true".ToLower(cul));
				}
				else {
					__main_enableconnect.Checked=bool.Parse("false".ToLower(cul));
				}
				var__main_units=this.Other.GetStringFromObject(__main_reg.GetValue("Software\\TitaniumWeather","Units"));
				// Only an exact "F" selects Fahrenheit; an empty or any other value selects
				// Celsius.
				if (LCompareEqual(var__main_units,"F")){
					__main_funits.Checked=bool.Parse("true".ToLower(cul));
					__main_cunits.Checked=bool.Parse("false".ToLower(cul));
				}
				else {
					__main_funits.Checked=bool.Parse("false".ToLower(cul));
					__main_cunits.Checked=bool.Parse("true".ToLower(cul));
				}
				// The display settings are loaded before scaling. The main, Display and backup forms
				// are each scaled only once, here.
				__main_displaysettings();
				__autoadjust_run("Main.MainFrm");
				__autoadjust_run("Main.Display");
				__autoadjust_run("Main.Form1");
				// Showing the main form is the last step, so if any earlier step throws, the catch
				// skips it together with every step left after the failing one.
				__main_mainfrm.show();
				ret="";
			}catch(Exception ex){ShowError(ex,"__main_app_start");ret="";}  
			return ret;
		}

		/// <summary>
		/// Current update exit: sets only forceupdate, unlike the full update, then launches the
		/// main program through __main_exitaction because reload is "true".
		/// </summary>
		private string __main_exitcurrent_click() {
			try {
				__main_reg.SetDWordValue("Software\\TitaniumWeather","forceupdate",1);
				var__main_reload="true";
				__main_exitaction();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_exitcurrent_click");return "";}  
		}

		/// <summary>
		/// Restores the sixteen values written by __main_backup_click, reading them in the same
		/// order and storing each under its registry name as a DWORD or a string. An empty line
		/// becomes 0 for the numeric fields.
		/// </summary>
		private string __main_import_click() {
			string var__main_import_click_todaytime;
			string var__main_import_click_fupdate;
			string var__main_import_click_nextupdate;
			string var__main_import_click_forecast;
			string var__main_import_click_links;
			string var__main_import_click_summary;
			string var__main_import_click_current;
			string var__main_import_click_radarnexrad;
			string var__main_import_click_userauto;
			string var__main_import_click_location;
			string var__main_import_click_radar1;
			string var__main_import_click_enableonoff;
			string ret;
			try {
				// Uses the same "_main_c1" key as the backup writer, so that key must be free
				// before this Add.
				htStreams.Add("_main_c1",new CStreamReader(Path.Combine(b4pdir, "TWBackup.txt"),Encoding.UTF8));
				string var__main_import_click_line1=((StreamReader)htStreams["_main_c1"]).ReadLine();
				// ReadLine returns null at the end of the file, and "@eof@" takes its place so the
				// later steps always get a string.
				var__main_import_click_todaytime=(var__main_import_click_line1==null?"@eof@":var__main_import_click_line1);
				string var__main_import_click_line2=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_fupdate=(var__main_import_click_line2==null?"@eof@":var__main_import_click_line2);
				string var__main_import_click_line3=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_nextupdate=(var__main_import_click_line3==null?"@eof@":var__main_import_click_line3);
				string var__main_import_click_line4=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_forecast=(var__main_import_click_line4==null?"@eof@":var__main_import_click_line4);
				string var__main_import_click_line5=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_links=(var__main_import_click_line5==null?"@eof@":var__main_import_click_line5);
				string var__main_import_click_line6=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_summary=(var__main_import_click_line6==null?"@eof@":var__main_import_click_line6);
				string var__main_import_click_line7=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_current=(var__main_import_click_line7==null?"@eof@":var__main_import_click_line7);
				string var__main_import_click_line8=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_radarnexrad=(var__main_import_click_line8==null?"@eof@":var__main_import_click_line8);
				string var__main_import_click_line9=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_units=(var__main_import_click_line9==null?"@eof@":var__main_import_click_line9);
				string var__main_import_click_line10=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_connect=(var__main_import_click_line10==null?"@eof@":var__main_import_click_line10);
				string var__main_import_click_line11=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_userauto=(var__main_import_click_line11==null?"@eof@":var__main_import_click_line11);
				string var__main_import_click_line12=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_ontime=(var__main_import_click_line12==null?"@eof@":var__main_import_click_line12);
				string var__main_import_click_line13=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_offtime=(var__main_import_click_line13==null?"@eof@":var__main_import_click_line13);
				string var__main_import_click_line14=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_location=(var__main_import_click_line14==null?"@eof@":var__main_import_click_line14);
				string var__main_import_click_line15=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_radar1=(var__main_import_click_line15==null?"@eof@":var__main_import_click_line15);
				string var__main_import_click_line16=((StreamReader)htStreams["_main_c1"]).ReadLine();
				var__main_import_click_enableonoff=(var__main_import_click_line16==null?"@eof@":var__main_import_click_line16);
				// The reader is closed before any registry write, so a parse failure below leaves
				// no open stream.
				if (htStreams.Contains("_main_c1")){
					((IStream)htStreams["_main_c1"]).Close();
					htStreams.Remove("_main_c1");
					System.GC.Collect();
				}
				// Writes run in file order and double.Parse of "@eof@" throws, so with a short
				// file every value before the first numeric field holding "@eof@" is already
				// stored. A five-line file stores its five values, then Summary, Current, Radars
				// and Units as "@eof@", and stops at Connect.
				__main_reg.SetDWordValue("Software\\TitaniumWeather","usertime",(int)(var__main_import_click_todaytime==""?0d:double.Parse(var__main_import_click_todaytime,cul)));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","fupdate",(int)(var__main_import_click_fupdate==""?0d:double.Parse(var__main_import_click_fupdate,cul)));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","nextupdate",(int)(var__main_import_click_nextupdate==""?0d:double.Parse(var__main_import_click_nextupdate,cul)));
				__main_reg.SetStringValue("Software\\TitaniumWeather","Forecast",var__main_import_click_forecast);
				__main_reg.SetStringValue("Software\\TitaniumWeather","Links",var__main_import_click_links);
				__main_reg.SetStringValue("Software\\TitaniumWeather","Summary",var__main_import_click_summary);
				__main_reg.SetStringValue("Software\\TitaniumWeather","Current",var__main_import_click_current);
				__main_reg.SetStringValue("Software\\TitaniumWeather","Radars",var__main_import_click_radarnexrad);
				__main_reg.SetStringValue("Software\\TitaniumWeather","Units",var__main_units);
				__main_reg.SetDWordValue("Software\\TitaniumWeather","Connect",(int)(var__main_connect==""?0d:double.Parse(var__main_connect,cul)));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","userauto",(int)(var__main_import_click_userauto==""?0d:double.Parse(var__main_import_click_userauto,cul)));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","ONtime",(int)(var__main_ontime==""?0d:double.Parse(var__main_ontime,cul)));
				__main_reg.SetDWordValue("Software\\TitaniumWeather","OFFtime",(int)(var__main_offtime==""?0d:double.Parse(var__main_offtime,cul)));
				__main_reg.SetStringValue("Software\\TitaniumWeather","Code",var__main_import_click_location);
				__main_reg.SetStringValue("Software\\TitaniumWeather","radar1",var__main_import_click_radar1);
				__main_reg.SetDWordValue("Software\\TitaniumWeather","EnableONOFF",(int)(var__main_import_click_enableonoff==""?0d:double.Parse(var__main_import_click_enableonoff,cul)));
				((int)System.Windows.Forms.MessageBox.Show("TWBackup.txt file imported.","Done",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Question,System.Windows.Forms.MessageBoxDefaultButton.Button1)).ToString(cul);
				ret="";
			}catch(Exception ex){
				// Any exception from opening, reading or writing ends here, is kept in lastError
				// and is shown with the same not-found message; ShowError is not called.
				lastError=ex;
				((int)System.Windows.Forms.MessageBox.Show("TWBackup.txt file not found, nothing imported.","Error",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Question,System.Windows.Forms.MessageBoxDefaultButton.Button1)).ToString(cul);
				ret="";
			}
			return ret;
		}

		/// <summary>
		/// Same as the main form's Backup/Restore.
		/// </summary>
		private string __main_twbackup2_click() {
			try {
				__main_form1.show();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_twbackup2_click");return "";}  
		}

		/// <summary>
		/// Display form menu entry for the current update exit; the work is done in
		/// __main_exitcurrent_click.
		/// </summary>
		private string __main_exitcurrent2_click() {
			try {
				__main_exitcurrent_click();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_exitcurrent2_click");return "";}  
		}

		/// <summary>
		/// Display form menu entry for exiting without an update.
		/// </summary>
		private string __main_exitno2_click() {
			try {
				__main_exitno_click();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_exitno2_click");return "";}  
		}

		/// <summary>
		/// Plain exit: reload stays "false" unless an update exit set it earlier, so
		/// __main_exitaction writes the Updated flag instead of launching the program. A changed
		/// icon set is still installed.
		/// </summary>
		private string __main_exitno_click() {
			try {
				__main_exitaction();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_exitno_click");return "";}  
		}

		/// <summary>
		/// The combo is refilled before the form is shown.
		/// </summary>
		private string __main_displaysetup_click() {
			try {
				__main_iconpopulate();
				__main_display.show();
				return "";
			}catch(Exception ex){ShowError(ex,"__main_displaysetup_click");return "";}  
		}

		/// <summary>
		/// Handles a new combo selection: stores the chosen name, updates the label and flags an
		/// icon install when the name differs from the previous one. Picking the same name again
		/// leaves the flag as it was, and once it is "true" nothing here resets it.
		/// </summary>
		private string __main_iconlist_selectionchanged(string var__main_index,string var__main_value) {
			string previousicons="";
			string ret;
			try {
				previousicons=var__main_icons;
				var__main_icons=var__main_value;
				__main_label8.Text="Type of Icons: "+var__main_icons;
				// CompareEqual also treats "" and "0" as the same name, so switching between those
				// two does not set the flag.
				if ((((!CompareEqual(previousicons,(var__main_icons))))).ToString(cul).ToLower(cul).ToLower(cul)==("true".ToLower(cul))){
					var__main_updatedicons="true";
				}
				ret="";
			}catch(Exception ex){
				ShowError(ex,"__main_iconlist_selectionchanged");
				ret="";
			}  
			return ret;
		}
		/// <summary>
		/// Registers every sub by name in htSubs with the delegate type that matches its argument
		/// count, then creates the three forms with their controls and menus. Each control gets its
		/// name, position, colors and font, is added to its parent form and is stored in htControls
		/// under the same name.
		/// </summary>
		private void initialize() {
			// The only two-argument handler, receiving index and value; the others take no
			// arguments except __autoadjust_run, which takes the form name.
			htSubs.Add("__main_iconlist_selectionchanged",new del2(__main_iconlist_selectionchanged));
			htSubs.Add("__main_displaysetup_click",new del0(__main_displaysetup_click));
			htSubs.Add("__main_exitno_click",new del0(__main_exitno_click));
			htSubs.Add("__main_exitno2_click",new del0(__main_exitno2_click));
			htSubs.Add("__main_exitcurrent2_click",new del0(__main_exitcurrent2_click));
			htSubs.Add("__main_twbackup2_click",new del0(__main_twbackup2_click));
			htSubs.Add("__main_import_click",new del0(__main_import_click));
			htSubs.Add("__main_exitcurrent_click",new del0(__main_exitcurrent_click));
			htSubs.Add("__main_app_start",new del0(__main_app_start));
			htSubs.Add("__main_exitaction",new del0(__main_exitaction));
			htSubs.Add("__main_displaysettings",new del0(__main_displaysettings));
			htSubs.Add("__main_displayback_click",new del0(__main_displayback_click));
			htSubs.Add("__main_backup_click",new del0(__main_backup_click));
			htSubs.Add("__main_exitfull_click",new del0(__main_exitfull_click));
			htSubs.Add("__main_iconpopulate",new del0(__main_iconpopulate));
			htSubs.Add("__main_twbackup_click",new del0(__main_twbackup_click));
			htSubs.Add("__main_autoupdate_click",new del0(__main_autoupdate_click));
			htSubs.Add("__main_exitfull2_click",new del0(__main_exitfull2_click));
			htSubs.Add("__autoadjust_run",new del1(__autoadjust_run));
			htSubs.Add("__main_cancelbackup_click",new del0(__main_cancelbackup_click));
			htSubs.Add("__main_enableonoff_click",new del0(__main_enableonoff_click));
			// Main setup form; the controls created below, up to the Display form, are added to
			// it.
			__main_mainfrm=new CEnhancedForm(this);
			__main_mainfrm.name="__main_mainfrm";
			__main_mainfrm.Text="Setup Options";
			__main_mainfrm.BackColor=Color.FromArgb(unchecked((int)4294967295));
			// Paints the form's graphics surface with its back color once, at creation.
			__main_mainfrm.graphics.FillRectangle(new SolidBrush(__main_mainfrm.BackColor),0,0,__main_mainfrm.Width,__main_mainfrm.Height);
			__main_mainfrm.AddEvents();
			htControls.Add("__main_mainfrm",__main_mainfrm);
			__main_ontimelist=new CEnhancedNumUpDown(this);
			__main_ontimelist.name="__main_ontimelist";
			__main_ontimelist.Left=30;
			__main_ontimelist.Top=55;
			__main_ontimelist.Width=60;
			// The on time range is 0 to 100 here; __main_app_start lowers the minimum to -1.
			__main_ontimelist.Maximum=new Decimal(100);
			__main_ontimelist.Value=new Decimal(0);
			__main_ontimelist.BackColor=Color.FromArgb(unchecked((int)4287416575));
			__main_ontimelist.Enabled=true;
			__main_ontimelist.Visible=true;
			__main_ontimelist.AddEvents();
			__main_mainfrm.Controls.Add(__main_ontimelist);
			htControls.Add("__main_ontimelist",__main_ontimelist);
			__main_offtimelist=new CEnhancedNumUpDown(this);
			__main_offtimelist.name="__main_offtimelist";
			__main_offtimelist.Left=30;
			__main_offtimelist.Top=80;
			__main_offtimelist.Width=60;
			// Off time goes up to 24; its minimum is also lowered to -1 at start.
			__main_offtimelist.Maximum=new Decimal(24);
			__main_offtimelist.Value=new Decimal(0);
			__main_offtimelist.BackColor=Color.FromArgb(unchecked((int)4287416575));
			__main_offtimelist.Enabled=true;
			__main_offtimelist.Visible=true;
			__main_offtimelist.AddEvents();
			__main_mainfrm.Controls.Add(__main_offtimelist);
			htControls.Add("__main_offtimelist",__main_offtimelist);
			__main_label9=new CEnhancedLabel(this);
			__main_label9.name="__main_label9";
			__main_label9.Left=5;
			__main_label9.Top=245;
			__main_label9.Width=230;
			__main_label9.Height=25;
			__main_label9.Text="TitaniumWeather by Jalvorix       ©2009";
			__main_label9.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label9.ForeColor=Color.FromArgb(unchecked((int)4284769380));
			__main_label9.Enabled=true;
			__main_label9.Visible=true;
			__main_label9.Font=new Font(__main_label9.Font.Name,9,__main_label9.Font.Style);
			__main_mainfrm.Controls.Add(__main_label9);
			htControls.Add("__main_label9",__main_label9);
			__main_updateinterval=new CEnhancedNumUpDown(this);
			__main_updateinterval.name="__main_updateinterval";
			__main_updateinterval.Left=30;
			__main_updateinterval.Top=120;
			__main_updateinterval.Width=60;
			// The update interval goes up to 360; __main_app_start sets its step to 15.
			__main_updateinterval.Maximum=new Decimal(360);
			__main_updateinterval.Value=new Decimal(0);
			__main_updateinterval.BackColor=Color.FromArgb(unchecked((int)4287416575));
			__main_updateinterval.Enabled=true;
			__main_updateinterval.Visible=true;
			__main_updateinterval.AddEvents();
			__main_mainfrm.Controls.Add(__main_updateinterval);
			htControls.Add("__main_updateinterval",__main_updateinterval);
			__main_finterval=new CEnhancedNumUpDown(this);
			__main_finterval.name="__main_finterval";
			__main_finterval.Left=30;
			__main_finterval.Top=145;
			__main_finterval.Width=60;
			// The forecast interval goes up to 24.
			__main_finterval.Maximum=new Decimal(24);
			__main_finterval.Value=new Decimal(0);
			__main_finterval.BackColor=Color.FromArgb(unchecked((int)4287416575));
			__main_finterval.Enabled=true;
			__main_finterval.Visible=true;
			__main_finterval.AddEvents();
			__main_mainfrm.Controls.Add(__main_finterval);
			htControls.Add("__main_finterval",__main_finterval);
			// Both unit buttons start unchecked; __main_app_start checks exactly one of them from
			// the stored Units value.
			__main_cunits=new CEnhancedRadioBtn(this);
			__main_cunits.name="__main_cunits";
			__main_cunits.Left=110;
			__main_cunits.Top=193;
			__main_cunits.Width=60;
			__main_cunits.Height=20;
			__main_cunits.Text="Celsius";
			__main_cunits.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_cunits.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_cunits.Enabled=true;
			__main_cunits.Visible=true;
			__main_cunits.Checked=false;
			__main_cunits.Font=new Font(__main_cunits.Font.Name,7,__main_cunits.Font.Style);
			__main_cunits.AddEvents();
			__main_mainfrm.Controls.Add(__main_cunits);
			htControls.Add("__main_cunits",__main_cunits);
			__main_funits=new CEnhancedRadioBtn(this);
			__main_funits.name="__main_funits";
			__main_funits.Left=170;
			__main_funits.Top=193;
			__main_funits.Width=70;
			__main_funits.Height=20;
			__main_funits.Text="Farenheit";
			__main_funits.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_funits.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_funits.Enabled=true;
			__main_funits.Visible=true;
			__main_funits.Checked=false;
			__main_funits.Font=new Font(__main_funits.Font.Name,7,__main_funits.Font.Style);
			__main_funits.AddEvents();
			__main_mainfrm.Controls.Add(__main_funits);
			htControls.Add("__main_funits",__main_funits);
			__main_label6=new CEnhancedLabel(this);
			__main_label6.name="__main_label6";
			__main_label6.Left=5;
			__main_label6.Top=195;
			__main_label6.Width=90;
			__main_label6.Height=20;
			__main_label6.Text="Weather Units";
			__main_label6.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label6.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label6.Enabled=true;
			__main_label6.Visible=true;
			__main_label6.Font=new Font(__main_label6.Font.Name,9,__main_label6.Font.Style);
			__main_mainfrm.Controls.Add(__main_label6);
			htControls.Add("__main_label6",__main_label6);
			__main_enableconnect=new CEnhancedCheckBox(this);
			__main_enableconnect.name="__main_enableconnect";
			__main_enableconnect.Left=5;
			__main_enableconnect.Top=170;
			__main_enableconnect.Width=175;
			__main_enableconnect.Height=20;
			__main_enableconnect.Text="Enable Connect to Internet";
			__main_enableconnect.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enableconnect.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enableconnect.Enabled=true;
			__main_enableconnect.Visible=true;
			__main_enableconnect.Checked=false;
			__main_enableconnect.Font=new Font(__main_enableconnect.Font.Name,9,__main_enableconnect.Font.Style);
			__main_enableconnect.AddEvents();
			__main_mainfrm.Controls.Add(__main_enableconnect);
			htControls.Add("__main_enableconnect",__main_enableconnect);
			__main_label5=new CEnhancedLabel(this);
			__main_label5.name="__main_label5";
			__main_label5.Left=93;
			__main_label5.Top=150;
			__main_label5.Width=140;
			__main_label5.Height=20;
			__main_label5.Text="Forecast Update Interval";
			__main_label5.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label5.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label5.Enabled=true;
			__main_label5.Visible=true;
			__main_label5.Font=new Font(__main_label5.Font.Name,8,__main_label5.Font.Style);
			__main_mainfrm.Controls.Add(__main_label5);
			htControls.Add("__main_label5",__main_label5);
			__main_label4=new CEnhancedLabel(this);
			__main_label4.name="__main_label4";
			__main_label4.Left=93;
			__main_label4.Top=125;
			__main_label4.Width=125;
			__main_label4.Height=20;
			__main_label4.Text="Update Interval";
			__main_label4.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label4.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label4.Enabled=true;
			__main_label4.Visible=true;
			__main_label4.Font=new Font(__main_label4.Font.Name,8,__main_label4.Font.Style);
			__main_mainfrm.Controls.Add(__main_label4);
			htControls.Add("__main_label4",__main_label4);
			__main_autoupdate=new CEnhancedCheckBox(this);
			__main_autoupdate.name="__main_autoupdate";
			__main_autoupdate.Left=5;
			__main_autoupdate.Top=100;
			__main_autoupdate.Width=160;
			__main_autoupdate.Height=20;
			__main_autoupdate.Text="Enable Auto Updates";
			__main_autoupdate.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_autoupdate.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_autoupdate.Enabled=true;
			__main_autoupdate.Visible=true;
			__main_autoupdate.Checked=false;
			__main_autoupdate.Font=new Font(__main_autoupdate.Font.Name,9,__main_autoupdate.Font.Style);
			__main_autoupdate.AddEvents();
			__main_mainfrm.Controls.Add(__main_autoupdate);
			htControls.Add("__main_autoupdate",__main_autoupdate);
			__main_label3=new CEnhancedLabel(this);
			__main_label3.name="__main_label3";
			__main_label3.Left=93;
			__main_label3.Top=83;
			__main_label3.Width=85;
			__main_label3.Height=15;
			__main_label3.Text="Off Time";
			__main_label3.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label3.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label3.Enabled=true;
			__main_label3.Visible=true;
			__main_label3.Font=new Font(__main_label3.Font.Name,8,__main_label3.Font.Style);
			__main_mainfrm.Controls.Add(__main_label3);
			htControls.Add("__main_label3",__main_label3);
			__main_inputlocation=new CEnhancedTextBox(this);
			__main_inputlocation.name="__main_inputlocation";
			__main_inputlocation.Left=5;
			__main_inputlocation.Top=15;
			__main_inputlocation.Width=160;
			__main_inputlocation.Height=22;
			// Placeholder text; __main_app_start replaces it with the stored location code.
			__main_inputlocation.Text="TextBox1";
			__main_inputlocation.BackColor=Color.FromArgb(unchecked((int)4287416575));
			__main_inputlocation.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_inputlocation.Enabled=true;
			__main_inputlocation.Visible=true;
			__main_inputlocation.Font=new Font(__main_inputlocation.Font.Name,9,__main_inputlocation.Font.Style);
			__main_inputlocation.multiline=false;
			__main_inputlocation.AddEvents();
			__main_mainfrm.Controls.Add(__main_inputlocation);
			htControls.Add("__main_inputlocation",__main_inputlocation);
			__main_label1=new CEnhancedLabel(this);
			__main_label1.name="__main_label1";
			__main_label1.Left=5;
			__main_label1.Top=0;
			__main_label1.Width=150;
			__main_label1.Height=20;
			__main_label1.Text="Zip or Location Code:";
			__main_label1.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label1.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label1.Enabled=true;
			__main_label1.Visible=true;
			__main_label1.Font=new Font(__main_label1.Font.Name,9,__main_label1.Font.Style);
			__main_mainfrm.Controls.Add(__main_label1);
			htControls.Add("__main_label1",__main_label1);
			__main_label2=new CEnhancedLabel(this);
			__main_label2.name="__main_label2";
			__main_label2.Left=93;
			__main_label2.Top=58;
			__main_label2.Width=75;
			__main_label2.Height=15;
			__main_label2.Text="On Time";
			__main_label2.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label2.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label2.Enabled=true;
			__main_label2.Visible=true;
			__main_label2.Font=new Font(__main_label2.Font.Name,8,__main_label2.Font.Style);
			__main_mainfrm.Controls.Add(__main_label2);
			htControls.Add("__main_label2",__main_label2);
			__main_enableonoff=new CEnhancedCheckBox(this);
			__main_enableonoff.name="__main_enableonoff";
			__main_enableonoff.Left=5;
			__main_enableonoff.Top=35;
			__main_enableonoff.Width=115;
			__main_enableonoff.Height=20;
			__main_enableonoff.Text="Use On/Off Times";
			__main_enableonoff.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enableonoff.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enableonoff.Enabled=true;
			__main_enableonoff.Visible=true;
			__main_enableonoff.Checked=false;
			__main_enableonoff.Font=new Font(__main_enableonoff.Font.Name,9,__main_enableonoff.Font.Style);
			__main_enableonoff.AddEvents();
			__main_mainfrm.Controls.Add(__main_enableonoff);
			htControls.Add("__main_enableonoff",__main_enableonoff);
			// Menus attach to a parent by name: the top-level entries to the form and the exit
			// entries to Save/Exit. Each parent name is already in htControls when a child names
			// it.
			__main_displaysetup=new CEnhancedMenu(this);
			__main_displaysetup.name="__main_displaysetup";
			__main_displaysetup.Text="Display Options";
			__main_displaysetup.Enabled=true;
			__main_displaysetup.Checked=false;
			__main_displaysetup.AddToObject("__main_mainfrm");
			__main_displaysetup.AddEvents();
			htControls.Add("__main_displaysetup",__main_displaysetup);
			__main_saveexit=new CEnhancedMenu(this);
			__main_saveexit.name="__main_saveexit";
			__main_saveexit.Text="Save/Exit";
			__main_saveexit.Enabled=true;
			__main_saveexit.Checked=false;
			__main_saveexit.AddToObject("__main_mainfrm");
			__main_saveexit.AddEvents();
			htControls.Add("__main_saveexit",__main_saveexit);
			__main_exitno=new CEnhancedMenu(this);
			__main_exitno.name="__main_exitno";
			__main_exitno.Text="Exit without updating";
			__main_exitno.Enabled=true;
			__main_exitno.Checked=false;
			__main_exitno.AddToObject("__main_saveexit");
			__main_exitno.AddEvents();
			htControls.Add("__main_exitno",__main_exitno);
			__main_exitcurrent=new CEnhancedMenu(this);
			__main_exitcurrent.name="__main_exitcurrent";
			__main_exitcurrent.Text="Exit and run Current Update";
			__main_exitcurrent.Enabled=true;
			__main_exitcurrent.Checked=false;
			__main_exitcurrent.AddToObject("__main_saveexit");
			__main_exitcurrent.AddEvents();
			htControls.Add("__main_exitcurrent",__main_exitcurrent);
			__main_exitfull=new CEnhancedMenu(this);
			__main_exitfull.name="__main_exitfull";
			__main_exitfull.Text="Exit and run full update";
			__main_exitfull.Enabled=true;
			__main_exitfull.Checked=false;
			__main_exitfull.AddToObject("__main_saveexit");
			__main_exitfull.AddEvents();
			htControls.Add("__main_exitfull",__main_exitfull);
			__main_twbackup=new CEnhancedMenu(this);
			__main_twbackup.name="__main_twbackup";
			__main_twbackup.Text="Backup/Restore";
			__main_twbackup.Enabled=true;
			__main_twbackup.Checked=false;
			__main_twbackup.AddToObject("__main_saveexit");
			__main_twbackup.AddEvents();
			htControls.Add("__main_twbackup",__main_twbackup);
			// Display options form, holding the page check boxes and the icon combo.
			__main_display=new CEnhancedForm(this);
			__main_display.name="__main_display";
			__main_display.Text="Display Options";
			__main_display.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_display.graphics.FillRectangle(new SolidBrush(__main_display.BackColor),0,0,__main_display.Width,__main_display.Height);
			__main_display.AddEvents();
			htControls.Add("__main_display",__main_display);
			__main_iconlist=new CEnhancedCombo(this);
			__main_iconlist.name="__main_iconlist";
			__main_iconlist.Left=20;
			__main_iconlist.Top=190;
			__main_iconlist.Width=125;
			__main_iconlist.Height=22;
			__main_iconlist.Text="";
			__main_iconlist.BackColor=Color.FromArgb(unchecked((int)4287416575));
			__main_iconlist.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_iconlist.Enabled=true;
			__main_iconlist.Visible=true;
			__main_iconlist.Font=new Font(__main_iconlist.Font.Name,9,__main_iconlist.Font.Style);
			// Unlike the other controls, the combo gets AddEvents only after it is placed on the
			// form and stored in htControls.
			__main_display.Controls.Add(__main_iconlist);
			htControls.Add("__main_iconlist",__main_iconlist);
			__main_iconlist.AddEvents();
			__main_enableradar=new CEnhancedCheckBox(this);
			__main_enableradar.name="__main_enableradar";
			__main_enableradar.Left=15;
			__main_enableradar.Top=140;
			__main_enableradar.Width=215;
			__main_enableradar.Height=25;
			__main_enableradar.Text="Enable Radar Page";
			__main_enableradar.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enableradar.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enableradar.Enabled=true;
			__main_enableradar.Visible=true;
			__main_enableradar.Checked=false;
			__main_enableradar.Font=new Font(__main_enableradar.Font.Name,10,__main_enableradar.Font.Style);
			__main_enableradar.AddEvents();
			__main_display.Controls.Add(__main_enableradar);
			htControls.Add("__main_enableradar",__main_enableradar);
			__main_label8=new CEnhancedLabel(this);
			__main_label8.name="__main_label8";
			__main_label8.Left=15;
			__main_label8.Top=170;
			__main_label8.Width=195;
			__main_label8.Height=20;
			__main_label8.Text="Type of Icons:";
			__main_label8.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label8.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_label8.Enabled=true;
			__main_label8.Visible=true;
			__main_label8.Font=new Font(__main_label8.Font.Name,10,__main_label8.Font.Style);
			__main_display.Controls.Add(__main_label8);
			htControls.Add("__main_label8",__main_label8);
			__main_label7=new CEnhancedLabel(this);
			__main_label7.name="__main_label7";
			__main_label7.Left=5;
			__main_label7.Top=245;
			__main_label7.Width=230;
			__main_label7.Height=20;
			__main_label7.Text="TitaniumWeather by Jalvorix       ©2009";
			__main_label7.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_label7.ForeColor=Color.FromArgb(unchecked((int)4284769380));
			__main_label7.Enabled=true;
			__main_label7.Visible=true;
			__main_label7.Font=new Font(__main_label7.Font.Name,9,__main_label7.Font.Style);
			__main_display.Controls.Add(__main_label7);
			htControls.Add("__main_label7",__main_label7);
			__main_enablelinks=new CEnhancedCheckBox(this);
			__main_enablelinks.name="__main_enablelinks";
			__main_enablelinks.Left=15;
			__main_enablelinks.Top=110;
			__main_enablelinks.Width=165;
			__main_enablelinks.Height=25;
			__main_enablelinks.Text="Enable Links Page";
			__main_enablelinks.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enablelinks.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enablelinks.Enabled=true;
			__main_enablelinks.Visible=true;
			__main_enablelinks.Checked=false;
			__main_enablelinks.Font=new Font(__main_enablelinks.Font.Name,10,__main_enablelinks.Font.Style);
			__main_enablelinks.AddEvents();
			__main_display.Controls.Add(__main_enablelinks);
			htControls.Add("__main_enablelinks",__main_enablelinks);
			__main_enableforecast=new CEnhancedCheckBox(this);
			__main_enableforecast.name="__main_enableforecast";
			__main_enableforecast.Left=15;
			__main_enableforecast.Top=80;
			__main_enableforecast.Width=200;
			__main_enableforecast.Height=25;
			__main_enableforecast.Text="Enable Forecast Pages";
			__main_enableforecast.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enableforecast.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enableforecast.Enabled=true;
			__main_enableforecast.Visible=true;
			__main_enableforecast.Checked=false;
			__main_enableforecast.Font=new Font(__main_enableforecast.Font.Name,10,__main_enableforecast.Font.Style);
			__main_enableforecast.AddEvents();
			__main_display.Controls.Add(__main_enableforecast);
			htControls.Add("__main_enableforecast",__main_enableforecast);
			__main_enablecurrent=new CEnhancedCheckBox(this);
			__main_enablecurrent.name="__main_enablecurrent";
			__main_enablecurrent.Left=15;
			__main_enablecurrent.Top=50;
			__main_enablecurrent.Width=200;
			__main_enablecurrent.Height=25;
			__main_enablecurrent.Text="Enable Current Page";
			__main_enablecurrent.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enablecurrent.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enablecurrent.Enabled=true;
			__main_enablecurrent.Visible=true;
			__main_enablecurrent.Checked=false;
			__main_enablecurrent.Font=new Font(__main_enablecurrent.Font.Name,10,__main_enablecurrent.Font.Style);
			__main_enablecurrent.AddEvents();
			__main_display.Controls.Add(__main_enablecurrent);
			htControls.Add("__main_enablecurrent",__main_enablecurrent);
			__main_enablesummary=new CEnhancedCheckBox(this);
			__main_enablesummary.name="__main_enablesummary";
			__main_enablesummary.Left=15;
			__main_enablesummary.Top=20;
			__main_enablesummary.Width=210;
			__main_enablesummary.Height=25;
			__main_enablesummary.Text="Enable Summary Page";
			__main_enablesummary.BackColor=Color.FromArgb(unchecked((int)4294967295));
			__main_enablesummary.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_enablesummary.Enabled=true;
			__main_enablesummary.Visible=true;
			__main_enablesummary.Checked=false;
			__main_enablesummary.Font=new Font(__main_enablesummary.Font.Name,10,__main_enablesummary.Font.Style);
			__main_enablesummary.AddEvents();
			__main_display.Controls.Add(__main_enablesummary);
			htControls.Add("__main_enablesummary",__main_enablesummary);
			// The Display form's menus mirror the main form's menus, and their handlers forward to
			// the main ones.
			__main_displayback=new CEnhancedMenu(this);
			__main_displayback.name="__main_displayback";
			__main_displayback.Text="Setup Options";
			__main_displayback.Enabled=true;
			__main_displayback.Checked=false;
			__main_displayback.AddToObject("__main_display");
			__main_displayback.AddEvents();
			htControls.Add("__main_displayback",__main_displayback);
			__main_saveexit2=new CEnhancedMenu(this);
			__main_saveexit2.name="__main_saveexit2";
			__main_saveexit2.Text="Save/Exit";
			__main_saveexit2.Enabled=true;
			__main_saveexit2.Checked=false;
			__main_saveexit2.AddToObject("__main_display");
			__main_saveexit2.AddEvents();
			htControls.Add("__main_saveexit2",__main_saveexit2);
			__main_exitno2=new CEnhancedMenu(this);
			__main_exitno2.name="__main_exitno2";
			__main_exitno2.Text="Exit without running update";
			__main_exitno2.Enabled=true;
			__main_exitno2.Checked=false;
			__main_exitno2.AddToObject("__main_saveexit2");
			__main_exitno2.AddEvents();
			htControls.Add("__main_exitno2",__main_exitno2);
			__main_exitcurrent2=new CEnhancedMenu(this);
			__main_exitcurrent2.name="__main_exitcurrent2";
			__main_exitcurrent2.Text="Exit and run Current Update";
			__main_exitcurrent2.Enabled=true;
			__main_exitcurrent2.Checked=false;
			__main_exitcurrent2.AddToObject("__main_saveexit2");
			__main_exitcurrent2.AddEvents();
			htControls.Add("__main_exitcurrent2",__main_exitcurrent2);
			__main_exitfull2=new CEnhancedMenu(this);
			__main_exitfull2.name="__main_exitfull2";
			__main_exitfull2.Text="Exit and run Full Update";
			__main_exitfull2.Enabled=true;
			__main_exitfull2.Checked=false;
			__main_exitfull2.AddToObject("__main_saveexit2");
			__main_exitfull2.AddEvents();
			htControls.Add("__main_exitfull2",__main_exitfull2);
			__main_twbackup2=new CEnhancedMenu(this);
			__main_twbackup2.name="__main_twbackup2";
			__main_twbackup2.Text="Backup/Restore";
			__main_twbackup2.Enabled=true;
			__main_twbackup2.Checked=false;
			__main_twbackup2.AddToObject("__main_saveexit2");
			__main_twbackup2.AddEvents();
			htControls.Add("__main_twbackup2",__main_twbackup2);
			// Backup form with the Backup, Import and Cancel buttons, shown from either
			// Backup/Restore menu.
			__main_form1=new CEnhancedForm(this);
			__main_form1.name="__main_form1";
			__main_form1.Text="TW Backup";
			__main_form1.BackColor=Color.FromArgb(unchecked((int)4292664540));
			__main_form1.graphics.FillRectangle(new SolidBrush(__main_form1.BackColor),0,0,__main_form1.Width,__main_form1.Height);
			__main_form1.AddEvents();
			htControls.Add("__main_form1",__main_form1);
			__main_cancelbackup=new CEnhancedButton(this);
			__main_cancelbackup.name="__main_cancelbackup";
			__main_cancelbackup.Left=10;
			__main_cancelbackup.Top=210;
			__main_cancelbackup.Width=220;
			__main_cancelbackup.Height=50;
			__main_cancelbackup.Text="Cancel";
			__main_cancelbackup.BackColor=Color.FromArgb(unchecked((int)4291358975));
			__main_cancelbackup.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_cancelbackup.Enabled=true;
			__main_cancelbackup.Visible=true;
			__main_cancelbackup.Font=new Font(__main_cancelbackup.Font.Name,9,__main_cancelbackup.Font.Style);
			__main_cancelbackup.AddEvents();
			__main_form1.Controls.Add(__main_cancelbackup);
			htControls.Add("__main_cancelbackup",__main_cancelbackup);
			__main_import=new CEnhancedButton(this);
			__main_import.name="__main_import";
			__main_import.Left=10;
			__main_import.Top=90;
			__main_import.Width=220;
			__main_import.Height=65;
			__main_import.Text="Import/Restore Settings";
			__main_import.BackColor=Color.FromArgb(unchecked((int)4291358975));
			__main_import.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_import.Enabled=true;
			__main_import.Visible=true;
			__main_import.Font=new Font(__main_import.Font.Name,9,__main_import.Font.Style);
			__main_import.AddEvents();
			__main_form1.Controls.Add(__main_import);
			htControls.Add("__main_import",__main_import);
			__main_backup=new CEnhancedButton(this);
			__main_backup.name="__main_backup";
			__main_backup.Left=10;
			__main_backup.Top=15;
			__main_backup.Width=220;
			__main_backup.Height=65;
			__main_backup.Text="Backup and save current settings";
			__main_backup.BackColor=Color.FromArgb(unchecked((int)4291358975));
			__main_backup.ForeColor=Color.FromArgb(unchecked((int)4278190080));
			__main_backup.Enabled=true;
			__main_backup.Visible=true;
			__main_backup.Font=new Font(__main_backup.Font.Name,9,__main_backup.Font.Style);
			__main_backup.AddEvents();
			__main_form1.Controls.Add(__main_backup);
			htControls.Add("__main_backup",__main_backup);
		}
		#endregion
		#endregion
	}
}
