/*
 * A settings form for the accounting link. Wrapper properties attach each grid and combo to its
 * event handlers, and Load creates and connects the objQB bridge, opens the global connection,
 * restores the window from the registry and fills the tree and combos. FormClosed closes that
 * connection, disconnects and clears objQB, and saves the window bounds. blnIsLoading is set in
 * the constructor and cleared once Load's connection step ends, whether or not that step
 * succeeded. fb_DataHasChanged is cleared as Load's last data step, so the form opens unchanged.
 * Window settings are stored under "AOQB2014", with the form's Name as the section.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;
using BQInstrument2014;

namespace AOQBClient2014Net
{
	public partial class frmSettings : System.Windows.Forms.Form
	{
		/// <summary>
		/// Passes straight through to its backing field. Unlike the control wrappers below, it
		/// attaches no event handlers.
		/// </summary>
		private UltraTabPageControl UltraTabPageControl7 {
			get {
				return _UltraTabPageControl7;
			}
			set {
				_UltraTabPageControl7 = value;
			}
		}

		/// <summary>
		/// Replacing the grid first detaches both handlers from the old control and then attaches
		/// them to the new one, so a grid is never wired twice or left wired after it is replaced.
		/// The new delegate instances can still remove the old subscriptions, because delegates are
		/// equal when they name the same method on the same instance.
		/// </summary>
		private UltraGrid grdProjects {
			get {
				return _grdProjects;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(grdProjects_InitializeLayout);
				AfterSelectChangeEventHandler selectHandler = new AfterSelectChangeEventHandler(grdProjects_AfterSelectChange);
				if (_grdProjects != null) {
					_grdProjects.InitializeLayout -= layoutHandler;
					_grdProjects.AfterSelectChange -= selectHandler;
				}
				_grdProjects = value;
				if (_grdProjects != null) {
					_grdProjects.InitializeLayout += layoutHandler;
					_grdProjects.AfterSelectChange += selectHandler;
				}
			}
		}

		/// <summary>
		/// Uses the cmbClassProjects layout handler, so both class combos run the same
		/// InitializeLayout code.
		/// </summary>
		private UltraCombo cmbClassItems {
			get {
				return _cmbClassItems;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbClassProjects_InitializeLayout);
				if (_cmbClassItems != null) {
					_cmbClassItems.InitializeLayout -= layoutHandler;
				}
				_cmbClassItems = value;
				if (_cmbClassItems != null) {
					_cmbClassItems.InitializeLayout += layoutHandler;
				}
			}
		}

		/// <summary>
		/// Uses the grdProjects handlers for both layout and selection change, so any edit to those
		/// handlers also affects this grid.
		/// </summary>
		private UltraGrid grdItems {
			get {
				return _grdItems;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(grdProjects_InitializeLayout);
				AfterSelectChangeEventHandler selectHandler = new AfterSelectChangeEventHandler(grdProjects_AfterSelectChange);
				if (_grdItems != null) {
					_grdItems.InitializeLayout -= layoutHandler;
					_grdItems.AfterSelectChange -= selectHandler;
				}
				_grdItems = value;
				if (_grdItems != null) {
					_grdItems.InitializeLayout += layoutHandler;
					_grdItems.AfterSelectChange += selectHandler;
				}
			}
		}

		private UltraCombo cmbClassProjects {
			get {
				return _cmbClassProjects;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbClassProjects_InitializeLayout);
				if (_cmbClassProjects != null) {
					_cmbClassProjects.InitializeLayout -= layoutHandler;
				}
				_cmbClassProjects = value;
				if (_cmbClassProjects != null) {
					_cmbClassProjects.InitializeLayout += layoutHandler;
				}
			}
		}

		/// <summary>
		/// Attached to the cmbACInc layout handler rather than to a handler of its own.
		/// </summary>
		private UltraCombo cmbInvVendorID {
			get {
				return _cmbInvVendorID;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbACInc_InitializeLayout);
				if (_cmbInvVendorID != null) {
					_cmbInvVendorID.InitializeLayout -= layoutHandler;
				}
				_cmbInvVendorID = value;
				if (_cmbInvVendorID != null) {
					_cmbInvVendorID.InitializeLayout += layoutHandler;
				}
			}
		}

		/// <summary>
		/// A plain wrapper with no event wiring, like UltraTabPageControl7.
		/// </summary>
		private UltraTabPageControl UltraTabPageControl8 {
			get {
				return _UltraTabPageControl8;
			}
			set {
				_UltraTabPageControl8 = value;
			}
		}

		/// <summary>
		/// cmbPAPG and cmbPAProject share all three handlers: lost focus, layout and close-up.
		/// </summary>
		private UltraCombo cmbPAPG {
			get {
				return _cmbPAPG;
			}
			set {
				EventHandler lostFocusHandler = new EventHandler(cmbPAProject_LostFocus);
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAProject_InitializeLayout);
				EventHandler closeUpHandler = new EventHandler(cmbPAProject_AfterCloseUp);
				if (_cmbPAPG != null) {
					_cmbPAPG.LostFocus -= lostFocusHandler;
					_cmbPAPG.InitializeLayout -= layoutHandler;
					_cmbPAPG.AfterCloseUp -= closeUpHandler;
				}
				_cmbPAPG = value;
				if (_cmbPAPG != null) {
					_cmbPAPG.LostFocus += lostFocusHandler;
					_cmbPAPG.InitializeLayout += layoutHandler;
					_cmbPAPG.AfterCloseUp += closeUpHandler;
				}
			}
		}

		private UltraCombo cmbPAProject {
			get {
				return _cmbPAProject;
			}
			set {
				EventHandler lostFocusHandler = new EventHandler(cmbPAProject_LostFocus);
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAProject_InitializeLayout);
				EventHandler closeUpHandler = new EventHandler(cmbPAProject_AfterCloseUp);
				if (_cmbPAProject != null) {
					_cmbPAProject.LostFocus -= lostFocusHandler;
					_cmbPAProject.InitializeLayout -= layoutHandler;
					_cmbPAProject.AfterCloseUp -= closeUpHandler;
				}
				_cmbPAProject = value;
				if (_cmbPAProject != null) {
					_cmbPAProject.LostFocus += lostFocusHandler;
					_cmbPAProject.InitializeLayout += layoutHandler;
					_cmbPAProject.AfterCloseUp += closeUpHandler;
				}
			}
		}

		/// <summary>
		/// cmbPAItem1 through cmbPAItem12 all send InitializeLayout to the one cmbPAItem1 handler.
		/// </summary>
		private UltraCombo cmbPAItem10 {
			get {
				return _cmbPAItem10;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem10 != null) {
					_cmbPAItem10.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem10 = value;
				if (_cmbPAItem10 != null) {
					_cmbPAItem10.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem9 {
			get {
				return _cmbPAItem9;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem9 != null) {
					_cmbPAItem9.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem9 = value;
				if (_cmbPAItem9 != null) {
					_cmbPAItem9.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem8 {
			get {
				return _cmbPAItem8;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem8 != null) {
					_cmbPAItem8.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem8 = value;
				if (_cmbPAItem8 != null) {
					_cmbPAItem8.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem7 {
			get {
				return _cmbPAItem7;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem7 != null) {
					_cmbPAItem7.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem7 = value;
				if (_cmbPAItem7 != null) {
					_cmbPAItem7.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem6 {
			get {
				return _cmbPAItem6;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem6 != null) {
					_cmbPAItem6.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem6 = value;
				if (_cmbPAItem6 != null) {
					_cmbPAItem6.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem5 {
			get {
				return _cmbPAItem5;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem5 != null) {
					_cmbPAItem5.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem5 = value;
				if (_cmbPAItem5 != null) {
					_cmbPAItem5.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem4 {
			get {
				return _cmbPAItem4;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem4 != null) {
					_cmbPAItem4.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem4 = value;
				if (_cmbPAItem4 != null) {
					_cmbPAItem4.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem3 {
			get {
				return _cmbPAItem3;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem3 != null) {
					_cmbPAItem3.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem3 = value;
				if (_cmbPAItem3 != null) {
					_cmbPAItem3.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem2 {
			get {
				return _cmbPAItem2;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem2 != null) {
					_cmbPAItem2.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem2 = value;
				if (_cmbPAItem2 != null) {
					_cmbPAItem2.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem1 {
			get {
				return _cmbPAItem1;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem1 != null) {
					_cmbPAItem1.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem1 = value;
				if (_cmbPAItem1 != null) {
					_cmbPAItem1.InitializeLayout += layoutHandler;
				}
			}
		}

		/// <summary>
		/// Neither filter combo has any event wiring.
		/// </summary>
		private UltraCombo cmbFilter4b {
			get {
				return _cmbFilter4b;
			}
			set {
				_cmbFilter4b = value;
			}
		}

		private UltraCombo cmbFilter4a {
			get {
				return _cmbFilter4a;
			}
			set {
				_cmbFilter4a = value;
			}
		}

		/// <summary>
		/// Both payroll item combos share the cmbPayroll layout handler.
		/// </summary>
		private UltraCombo cmbPayrollItems11 {
			get {
				return _cmbPayrollItems11;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPayroll_InitializeLayout);
				if (_cmbPayrollItems11 != null) {
					_cmbPayrollItems11.InitializeLayout -= layoutHandler;
				}
				_cmbPayrollItems11 = value;
				if (_cmbPayrollItems11 != null) {
					_cmbPayrollItems11.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPayrollItems10 {
			get {
				return _cmbPayrollItems10;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPayroll_InitializeLayout);
				if (_cmbPayrollItems10 != null) {
					_cmbPayrollItems10.InitializeLayout -= layoutHandler;
				}
				_cmbPayrollItems10 = value;
				if (_cmbPayrollItems10 != null) {
					_cmbPayrollItems10.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbClassPG {
			get {
				return _cmbClassPG;
			}
			set {
				EventHandler lostFocusHandler = new EventHandler(cmbClassPG_LostFocus);
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbClassPG_InitializeLayout);
				EventHandler closeUpHandler = new EventHandler(cmbClassPG_AfterCloseUp);
				if (_cmbClassPG != null) {
					_cmbClassPG.LostFocus -= lostFocusHandler;
					_cmbClassPG.InitializeLayout -= layoutHandler;
					_cmbClassPG.AfterCloseUp -= closeUpHandler;
				}
				_cmbClassPG = value;
				if (_cmbClassPG != null) {
					_cmbClassPG.LostFocus += lostFocusHandler;
					_cmbClassPG.InitializeLayout += layoutHandler;
					_cmbClassPG.AfterCloseUp += closeUpHandler;
				}
			}
		}

		/// <summary>
		/// Has its own lost-focus and close-up handlers but uses the cmbClassPG layout handler.
		/// </summary>
		private UltraCombo cmbClassIG {
			get {
				return _cmbClassIG;
			}
			set {
				EventHandler lostFocusHandler = new EventHandler(cmbClassIG_LostFocus);
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbClassPG_InitializeLayout);
				EventHandler closeUpHandler = new EventHandler(cmbClassIG_AfterCloseUp);
				if (_cmbClassIG != null) {
					_cmbClassIG.LostFocus -= lostFocusHandler;
					_cmbClassIG.InitializeLayout -= layoutHandler;
					_cmbClassIG.AfterCloseUp -= closeUpHandler;
				}
				_cmbClassIG = value;
				if (_cmbClassIG != null) {
					_cmbClassIG.LostFocus += lostFocusHandler;
					_cmbClassIG.InitializeLayout += layoutHandler;
					_cmbClassIG.AfterCloseUp += closeUpHandler;
				}
			}
		}

		private UltraCombo cmbPAItem11 {
			get {
				return _cmbPAItem11;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem11 != null) {
					_cmbPAItem11.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem11 = value;
				if (_cmbPAItem11 != null) {
					_cmbPAItem11.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraCombo cmbPAItem12 {
			get {
				return _cmbPAItem12;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(cmbPAItem1_InitializeLayout);
				if (_cmbPAItem12 != null) {
					_cmbPAItem12.InitializeLayout -= layoutHandler;
				}
				_cmbPAItem12 = value;
				if (_cmbPAItem12 != null) {
					_cmbPAItem12.InitializeLayout += layoutHandler;
				}
			}
		}

		private UltraGrid grdConType {
			get {
				return _grdConType;
			}
			set {
				InitializeLayoutEventHandler layoutHandler = new InitializeLayoutEventHandler(grdConType_InitializeLayout);
				if (_grdConType != null) {
					_grdConType.InitializeLayout -= layoutHandler;
				}
				_grdConType = value;
				if (_grdConType != null) {
					_grdConType.InitializeLayout += layoutHandler;
				}
			}
		}

		/// <summary>
		/// Reacts when the drop-down of the editor button closes up.
		/// </summary>
		private UltraTextEditor txtConType {
			get {
				return _txtConType;
			}
			set {
				EditorButtonEventHandler closeUpHandler = new EditorButtonEventHandler(txtConType_AfterEditorButtonCloseUp);
				if (_txtConType != null) {
					_txtConType.AfterEditorButtonCloseUp -= closeUpHandler;
				}
				_txtConType = value;
				if (_txtConType != null) {
					_txtConType.AfterEditorButtonCloseUp += closeUpHandler;
				}
			}
		}

		/// <summary>
		/// Load and FormClosed are subscribed before InitializeComponent runs. blnIsLoading is also
		/// raised before it, so any handler reached while the designer code builds the controls
		/// runs with the flag set. In this class, only the finally block in Load lowers the flag
		/// again.
		/// </summary>
		public frmSettings()
		{
			base.FormClosed += frmSettings_FormClosed;
			base.Load += frmSettings_Load;
			blnIsLoading = true;
			this.InitializeComponent();
		}

		/// <summary>
		/// Runs the shutdown work in order: close the global connection, disconnect and clear the
		/// bridge, then save the window state under the form's Name.
		/// </summary>
		private void frmSettings_FormClosed(System.Object sender, System.Windows.Forms.FormClosedEventArgs e)
		{
			// Every exception is swallowed here. A failure at any step, such as a null objQB, ends
			// the method silently and leaves the earlier registry values in place.
			try {
				// Closes the connection only when it is open, so a connection that is already
				// closed is left as it is.
				if (mdlGProc.cnGlobal.State == ConnectionState.Open) {
					mdlGProc.cnGlobal.Close();
				}

				// The bridge is disconnected before its reference is dropped.
				objQB.ConnectToQB(false);
				objQB = null;

				string strAppName;
				string strSectionName;

				string strKeyName;
				object vKeyValue;
				// A minimized window is restored first, so the bounds saved below are its normal
				// ones and not those of the minimized window.
				if (this.WindowState == FormWindowState.Minimized) {
					this.WindowState = FormWindowState.Normal;
				}
				// Size and position are stored only for a normal window. A maximized window stores
				// only State, so the last normal bounds stay in the registry for the next restore.
				if (this.WindowState != FormWindowState.Maximized) {
					strAppName = "AOQB2014";
					strSectionName = this.Name;
					strKeyName = "Top";
					vKeyValue = this.Top;
					mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
					// The values are passed by ref, so whatever the save call leaves in vKeyValue
					// and strSectionName is written back to the form's Top and Name. Height, Width
					// and Left follow the same round trip.
					this.Top = Conversions.ToInteger(vKeyValue);
					this.Name = strSectionName;

					strAppName = "AOQB2014";
					strSectionName = this.Name;
					strKeyName = "Height";
					vKeyValue = this.Height;
					mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
					this.Height = Conversions.ToInteger(vKeyValue);
					this.Name = strSectionName;

					strAppName = "AOQB2014";
					strSectionName = this.Name;
					strKeyName = "Width";
					vKeyValue = this.Width;
					mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
					this.Width = Conversions.ToInteger(vKeyValue);
					this.Name = strSectionName;

					strAppName = "AOQB2014";
					strSectionName = this.Name;
					strKeyName = "Left";
					vKeyValue = this.Left;
					mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
					this.Left = Conversions.ToInteger(vKeyValue);
					this.Name = strSectionName;

					strAppName = "AOQB2014";
					strSectionName = this.Name;
					strKeyName = "State";
					// "0" marks a normal window. Load restores the saved bounds for any State
					// other than "2".
					vKeyValue = "0";
					mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
					this.Name = strSectionName;
				} else if (this.WindowState == FormWindowState.Maximized) {
					strAppName = "AOQB2014";
					strSectionName = this.Name;
					strKeyName = "State";
					// "2" makes the next Load maximize the form and ignore the stored bounds.
					vKeyValue = "2";
					mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
					this.Name = strSectionName;
				}

			} catch (Exception) {
			}
		}

		/// <summary>
		/// Builds the form while it is hidden. It connects objQB, restores the window placement,
		/// fills the tree and combos, and selects the starting node and row. Only then does it show
		/// the form.
		/// </summary>
		private void frmSettings_Load(System.Object sender, System.EventArgs e)
		{
			int intDefaultX = 0;
			int intDefaultY = 0;

			// The form stays hidden and the wait cursor stays on until every step below has
			// finished.
			this.Visible = false;
			Cursor.Current = Cursors.WaitCursor;

			m_blnErrOccured = false;
			this.Text = mdlGProc.gs_AppName + " - QuickBooks Integration Settings";
			// Each label's hard-coded product name is replaced with gs_AppName. If a label does
			// not contain that name, its text is unchanged.
			Label10.Text = Label10.Text.Replace("ArchiOffice", mdlGProc.gs_AppName);
			Label11.Text = Label11.Text.Replace("ArchiOffice", mdlGProc.gs_AppName);
			Label14.Text = Label14.Text.Replace("ArchiOffice", mdlGProc.gs_AppName);
			Label17.Text = Label17.Text.Replace("ArchiOffice", mdlGProc.gs_AppName);
			lblPAInfo.Text = lblPAInfo.Text.Replace("ArchiOffice", mdlGProc.gs_AppName);

			try {
				try {
					// The bridge is configured before ConnectToQB is called, so the connection
					// uses these settings. gs_Country is read from the bridge only after that
					// call.
					objQB = new AOQBClient2014.CAOQBBridge();
					objQB.UseBQSTable = true;
					objQB.ConnectString = mdlGProc.g_strConnectString;
					objQB.SetAppName = mdlGProc.gs_AppName;
					objQB.IsQBSingleMode = false;
					objQB.IsSilentMode = false;
					objQB.UsePreferencesBQ = true;
					objQB.ConnectToQB(true);

					mdlGProc.gs_Country = objQB.QBCountry2008;
					mdlGProc.gp_cnGlobal(true);
				} catch (Exception ex) {
					// An error during connection sets m_blnErrOccured and is passed to the shared
					// handler without rethrowing, so Load carries on to the layout steps.
					m_blnErrOccured = true;
					mdlGeneralModule.gp_ExceptionHandler(ref ex, false);
				}
			} finally {
				// Clears the loading flag on both the success path and the failure path.
				blnIsLoading = false;
			}

			mdlGProc.gp_SetTabs(tabSettings);

			// The default position comes from the form's current size, so it is computed before
			// any stored bounds are applied.
			mdlGProc.gp_GetDefaultXY(this.Width, this.Height, ref intDefaultX, ref intDefaultY);

			//restore state of the form to what it was when closed
			if (Conversions.ToString(mdlGeneralModule.gf_GetRegSetting("AOQB2014", this.Name, "State", "0")) != "2") {
				// Each registry read falls back to its default when the key is absent. On a first
				// run with no saved keys, the form is placed at intDefaultX and intDefaultY and
				// keeps its current width and height.
				this.SetBounds(Conversions.ToInteger(mdlGeneralModule.gf_GetRegSetting("AOQB2014", this.Name, "Left", Conversions.ToString(intDefaultX))), Conversions.ToInteger(mdlGeneralModule.gf_GetRegSetting("AOQB2014", this.Name, "Top", Conversions.ToString(intDefaultY))), Conversions.ToInteger(mdlGeneralModule.gf_GetRegSetting("AOQB2014", this.Name, "Width", this.Width.ToString())), Conversions.ToInteger(mdlGeneralModule.gf_GetRegSetting("AOQB2014", this.Name, "Height", this.Height.ToString())));
				// Processes pending window messages so the new bounds take effect before the tree
				// and combos are filled.
				Application.DoEvents();
			} else {
				// A stored State of "2" maximizes the form, and the saved Left, Top, Width and
				// Height are not read.
				this.WindowState = FormWindowState.Maximized;
			}

			FilltvMain();
			// The version shown is the file version of the running assembly, not its assembly
			// version.
			lblVersion.Text = "Version " + FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion;

			// Connects again and copies the host version and company file name only when the call
			// returns true. On false, both fields keep their earlier values.
			if (objQB.ConnectToQB(true)) {
				m_intQBHostVer = objQB.QBHostVer;
				fs_CompanyFileName = objQB.QBDB;
			}

			chkIgnoreLastSync.Visible = true;
			Cursor.Current = Cursors.WaitCursor;

			// A company file name already shown in txtQBDB is kept, and the bridge's file name
			// fills the box only when it is empty.
			if (txtQBDB.Text == "") {
				txtQBDB.Text = fs_CompanyFileName;
			}

			// The change flag is cleared before the combos are filled and again after the
			// selection steps. Whatever those steps set it to is discarded, so the form opens with
			// no pending changes.
			fb_DataHasChanged = false;
			fp_FloodOtherCombos();
			// Loads the Employees module before the tree selection moves to the Send node.
			LstModulesClick("Employees");
			tvMain.Focus();
			tvMain.Select();
			// The Send node is found by key, then made both the active node and the selected node.
			tvMain.ActiveNode = tvMain.Nodes["Send"];

			tvMain.Nodes["Send"].Selected = true;

			grdInvItems.Selected.Rows.Clear();
			grdInvItems.ActiveRow = null;
			// Any existing selection is cleared before the first row is activated. This requires
			// grdInvItems to have at least one row, because Rows[0] is indexed directly and Load
			// has no handler around it.
			grdInvItems.Rows[0].Activate();
			grdInvItems.Rows[0].Selected = true;


			fb_DataHasChanged = false;

			// The form is shown only after the selection and the change flag have been set, so its
			// first paint already reflects them.
			this.Visible = true;
			Cursor.Current = Cursors.Default;
		}
	}
}
