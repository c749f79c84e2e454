using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace Dbasic.EnhancedControls {
	/// <summary>
	/// A control of the program's forms that connects its own events to the program's subs.
	/// </summary>
	public interface IEnhancedControl {
		void AddRunTimeEvent(string eventName,string subName);
	}

	/// <summary>
	/// Connects events to the subs in b4p.htSubs, for the enhanced controls and for any other
	/// object the program keeps. htShemotAzamim maps such an object to its name.
	/// </summary>
	public class CEnhancedObject {
		b4p b;
		public Hashtable htShemotAzamim=new Hashtable();

		public CEnhancedObject(b4p b) {
			this.b=b;
		}

		/// <summary>
		/// Runs the sub subName whenever obj raises the event eventName. b4p.sender holds name while
		/// the sub runs. A combo box hands its index and selected text to the sub. Nothing is
		/// connected when the program has no such sub.
		/// </summary>
		public void AddRunTimeEvent(object obj,string name,string eventName,string subName) {
			Delegate sub=(Delegate)b.htSubs[subName];
			if (sub==null) return;
			EventHandler run=delegate(object s,EventArgs e) {
				object[] args=new object[0];
				ComboBox combo=obj as ComboBox;
				if (combo!=null) args=new object[]{combo.SelectedIndex.ToString(b4p.cul),combo.SelectedIndex<0?"":combo.Items[combo.SelectedIndex].ToString()};
				b.sender=name;
				sub.DynamicInvoke(args);
			};
			EventInfo ei=obj.GetType().GetEvent(eventName,BindingFlags.IgnoreCase|BindingFlags.Public|BindingFlags.Instance);
			ei.AddEventHandler(obj,Delegate.CreateDelegate(ei.EventHandlerType,run.Target,run.Method));
		}
	}

	/// <summary>
	/// A form of the program. It is portrait, with a client area 240 wide as on the device, and
	/// graphics draws on an image that is shown as its background. Only one form is shown at a
	/// time.
	/// </summary>
	public class CEnhancedForm : Form, IEnhancedControl {
		b4p b;
		public Graphics graphics;

		public CEnhancedForm(b4p b) {
			this.b=b;
			ClientSize=new Size(240,280);
			BackgroundImage=new Bitmap(Width,Height);
			graphics=Graphics.FromImage(BackgroundImage);
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("Closed",name+"_close");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}

		/// <summary>
		/// The first form shown is the main form, which Main hands to Application.Run. Any later
		/// call shows this form in place of the one shown before, at the same spot.
		/// </summary>
		public void show() {
			if (b.mainForm==null) b.mainForm=this;
			else if (b.shownForm!=this) {
				StartPosition=FormStartPosition.Manual;
				Location=b.shownForm.Location;
				Show();
				b.shownForm.Hide();
			}
			b.shownForm=this;
		}

		/// <summary>
		/// Closing the main window ends the program. Closing another form's window closes the main
		/// one too, so the program never runs on with no window.
		/// </summary>
		protected override void OnClosed(EventArgs e) {
			base.OnClosed(e);
			if (this==b.mainForm) b.CloseProgram();
			else if (!b.quitFlag && b.mainForm!=null) b.mainForm.Close();
		}
	}

	public class CEnhancedMenu : MenuItem, IEnhancedControl {
		b4p b;

		public CEnhancedMenu(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		/// <summary>
		/// Adds this item to the main menu of the form stored under key, or under the menu item
		/// stored there.
		/// </summary>
		public void AddToObject(string key) {
			Form form=b.htControls[key] as Form;
			if (form==null) {
				((MenuItem)b.htControls[key]).MenuItems.Add(this);
				return;
			}
			if (form.Menu==null) form.Menu=new MainMenu();
			form.Menu.MenuItems.Add(this);
		}

		public void AddEvents() {
			AddRunTimeEvent("Click",name+"_click");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedButton : Button, IEnhancedControl {
		b4p b;

		public CEnhancedButton(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("Click",name+"_click");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedCheckBox : CheckBox, IEnhancedControl {
		b4p b;

		public CEnhancedCheckBox(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("Click",name+"_click");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedRadioBtn : RadioButton, IEnhancedControl {
		b4p b;

		public CEnhancedRadioBtn(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("Click",name+"_click");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedNumUpDown : NumericUpDown, IEnhancedControl {
		b4p b;

		public CEnhancedNumUpDown(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("ValueChanged",name+"_valuechanged");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedTextBox : TextBox, IEnhancedControl {
		b4p b;

		public CEnhancedTextBox(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public bool multiline {
			get { return Multiline; }
			set { Multiline=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("LostFocus",name+"_lostfocus");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedCombo : ComboBox, IEnhancedControl {
		b4p b;

		public CEnhancedCombo(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddEvents() {
			AddRunTimeEvent("SelectedIndexChanged",name+"_selectionchanged");
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}

	public class CEnhancedLabel : Label, IEnhancedControl {
		b4p b;

		public CEnhancedLabel(b4p b) {
			this.b=b;
		}

		public string name {
			get { return Name; }
			set { Name=value; }
		}

		public void AddRunTimeEvent(string eventName,string subName) {
			b.CEnhancedObject.AddRunTimeEvent(this,name,eventName,subName);
		}
	}
}
