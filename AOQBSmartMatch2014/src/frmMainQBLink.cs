/*
 * A window for matching records between this application's database and a QuickBooks company file,
 * one data module at a time, using three grids: matched pairs, unmatched application records and
 * unmatched QuickBooks records. Layout is read from stored settings when the form is set up and
 * written back when it closes. Load binds the Employee tables. Refresh turns the combo text into a
 * module, reloads all three grids and then restores the module's saved "active only" checkboxes.
 * The link, unlink and reload routines get the grids by ref, and the form takes back whatever
 * grids they leave there.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using QBFC5Lib;
using System.Diagnostics;
using System.ComponentModel;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.Misc;
using AOQBClient2014Net;
using BQInstrument2014;

namespace AOQBSmartMatch2014
{
	internal partial class frmMainQBLink : System.Windows.Forms.Form
	{
		
		/// <summary>
		/// Builds a new form when none exists or the last one was disposed.
		/// m_InitializingDefInstance is true only while the constructor runs. The setter replaces
		/// the instance with no check.
		/// </summary>
		public static frmMainQBLink DefInstance {
			get {
				if (m_vb6FormDefInstance == null || m_vb6FormDefInstance.IsDisposed) {
					m_InitializingDefInstance = true;
					m_vb6FormDefInstance = new frmMainQBLink();
					m_InitializingDefInstance = false;
				}
				return m_vb6FormDefInstance;
			}
			set {
				m_vb6FormDefInstance = value;
			}
		}
		
		
		private void subInitializeForm()
		{
			TB.ToolbarSettings.CaptionPlacement = Infragistics.Win.TextPlacement.AboveTextEditor;
			// Closed writes State "2" for a maximized window and "0" otherwise. Any value but "2",
			// including the default, applies saved bounds, which default to 0, 0, 750 and 550.
			if (System.Convert.ToString(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "State", "0")) != "2") {
				this.SetBounds(System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Left", "0")), System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Top", "0")), System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Width", "750")), System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Height", "550")));
			}
			else {
				this.WindowState = FormWindowState.Maximized;
			}
			// Processes pending window messages so the new bounds or maximized state are handled
			// before the toolbar and grids are configured.
			System.Windows.Forms.Application.DoEvents();
			
			// Only Bottom, which Closed stores as its number, moves the toolbar; any other stored
			// value leaves it at its designer position.
			if (System.Convert.ToString(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "DockedPosition", "Top")) == System.Convert.ToString((int) Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom)) {
				TB.Toolbars[0].DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			}
			
			((StateButtonTool) TB.Tools["kAutoFit"]).Checked = System.Convert.ToBoolean(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "kAutoFit", System.Convert.ToString(true)));
			
			// Tab, grid and label setup runs after the window and toolbar state are restored.
			mdlGProc.gp_SetTabs(tcLinkUnLink);
			subSetGridLayout();
			subSetLabelColor();
			
			// Captions are built from gs_AppName, so they follow whatever application name the
			// module holds.
			this.Label1.Text = "Matched " + mdlMain.gs_AppName + " and QuickBooks records";
			this.ulblBQFileC.Text = mdlMain.gs_AppName + " File:";
			this.Label2.Text = "Unmatched " + mdlMain.gs_AppName + " records ";
			this.Text = mdlMain.gs_AppName + " <---> QuickBooks  Smart Match";
		}
		
		private void frmMain_Load(System.Object eventSender, System.EventArgs eventArgs)
		{
			// Both captions are filled before the tables are checked, so they are set even when
			// the form then closes.
			this.ulblQBFile.Text = QBVars.QB.SessionManager.GetCurrentCompanyFileName();
			this.ulblBQFile.Text = mdlDecl.Global.Database;
			
			// If the tables can't be created, the form closes at once. The combo stays empty and
			// blnIsLoading is not cleared.
			if (!clsBQQBProcs.funCreateTables()) {
				this.Close();
			}
			else {
				// These nine texts must match the case labels in subRefreshGrids exactly. A text
				// with no case there leaves dmSelected at its previous module.
				ComboBoxTool mytool = (ComboBoxTool) TB.Tools["kData"];
				Infragistics.Win.ValueListItemsCollection List = mytool.ValueList.ValueListItems;
				List.Add("Employees");
				List.Add("Vendors");
				List.Add("Clients");
				List.Add("Projects");
				List.Add("Job Codes");
				List.Add("Account Codes");
				List.Add("Time records");
				List.Add("Invoices");
				List.Add("Payments");
				// The combo text, dmSelected and the three DataSource assignments all name
				// Employees, so the first view is consistent without a refresh.
				mytool.Text = "Employees";
				this.dmSelected = mdlDecl.DataModule.Employee;
				
				this.grdLinked.DataSource = mdlDecl.LinkedTables.Employee;
				this.grdBQUnLinked.DataSource = mdlDecl.AOTables.Employee;
				this.grdQuickBooksUnLinked.DataSource = mdlDecl.QBTables.Employee;
				
				// Cleared only on the successful path, after the grids are bound.
				this.blnIsLoading = false;
			}
		}
		
		private void frmMain_Closed(System.Object eventSender, System.EventArgs eventArgs)
		{
			string strAppName;
			string strSectionName;
			string strKeyName;
			object vKeyValue;
			// Set here and reset to Default at the end of the handler.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			
			// A minimized window is restored first, so the position saved below belongs to the
			// normal window. It then takes the non-maximized branch and saves State "0".
			if (this.WindowState == System.Windows.Forms.FormWindowState.Minimized) {
				this.WindowState = System.Windows.Forms.FormWindowState.Normal;
			}
			
			if (this.WindowState != System.Windows.Forms.FormWindowState.Maximized) {
				strAppName = "AO2014";
				strSectionName = this.Name;
				strKeyName = "Top";
				vKeyValue = this.Top;
				// gf_SaveRegSetting takes every argument by ref. After each call the value is
				// copied back into the property and the section into Name, because the callee may
				// have changed them. Every save below follows the same pattern.
				mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
				this.Top = System.Convert.ToInt32(vKeyValue);
				this.Name = strSectionName;
				strAppName = "AO2014";
				strSectionName = this.Name;
				strKeyName = "Height";
				vKeyValue = this.Height;
				mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
				this.Height = System.Convert.ToInt32(vKeyValue);
				this.Name = strSectionName;
				strAppName = "AO2014";
				strSectionName = this.Name;
				strKeyName = "Width";
				vKeyValue = this.Width;
				mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
				this.Width = System.Convert.ToInt32(vKeyValue);
				this.Name = strSectionName;
				strAppName = "AO2014";
				strSectionName = this.Name;
				strKeyName = "Left";
				vKeyValue = this.Left;
				mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
				this.Left = System.Convert.ToInt32(vKeyValue);
				this.Name = strSectionName;
				strAppName = "AO2014";
				strSectionName = this.Name;
				strKeyName = "State";
				vKeyValue = "0";
				mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
				this.Name = strSectionName;
			}
			else if (this.WindowState == System.Windows.Forms.FormWindowState.Maximized) {
				strAppName = "AO2014";
				strSectionName = this.Name;
				strKeyName = "State";
				// Only the state is saved for a maximized window, so the previously saved bounds
				// stay for the next normal-size start.
				vKeyValue = "2";
				mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
				this.Name = strSectionName;
			}
			
			strAppName = "AO2014";
			strSectionName = this.Name;
			strKeyName = "DockedPosition";
			UltraToolbar toolbar = TB.Toolbars[0];
			// The enum value is boxed into vKeyValue and converted back with Convert.ToInt32 after
			// the call.
			vKeyValue = toolbar.DockedPosition;
			mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
			toolbar.DockedPosition = (Infragistics.Win.UltraWinToolbars.DockedPosition) System.Convert.ToInt32(vKeyValue);
			this.Name = strSectionName;
			
			strAppName = "AO2014";
			strSectionName = this.Name;
			strKeyName = "kAutoFit";
			StateButtonTool autoFitTool = (StateButtonTool) TB.Tools["kAutoFit"];
			// Read back at startup with Convert.ToBoolean, with true as the default when nothing
			// was saved.
			vKeyValue = autoFitTool.Checked;
			mdlGeneralModule.gf_SaveRegSetting(ref strAppName, ref strSectionName, ref strKeyName, ref vKeyValue);
			autoFitTool.Checked = System.Convert.ToBoolean(vKeyValue);
			this.Name = strSectionName;
			
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		
		/// <summary>
		/// The Link tab shows matched records, so only Unlink is enabled there. The UnLink tab
		/// enables only Link and also resizes the grids. Any other tab key leaves the buttons as
		/// they are.
		/// </summary>
		private void tcLinkUnLink_SelectedTabChanged(System.Object eventSender, Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs eventArgs)
		{
			string tb = this.tcLinkUnLink.SelectedTab.Key;
			switch (tb) {
				case "Link":
					this.TB.Tools["kLink"].SharedProps.Enabled = false;
					this.TB.Tools["kUnLink"].SharedProps.Enabled = true;
					break;
				case "UnLink":
					this.TB.Tools["kLink"].SharedProps.Enabled = true;
					this.TB.Tools["kUnLink"].SharedProps.Enabled = false;
					this.subResizeGrids();
					break;
			}
		}
		
		/// <summary>
		/// Dispatches on the tool's key. Keys with no case do nothing.
		/// </summary>
		private void TB_ToolClick(System.Object eventSender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs eventArgs)
		{
			Infragistics.Win.UltraWinToolbars.ToolBase Tool = eventArgs.Tool;
			string tb = Tool.Key;
			UltraGrid linkedGrid;
			UltraGrid bqGrid;
			UltraGrid qbGrid;
			switch (tb) {
				case "kSupport":
					try {
						// Any exception from opening the support page is swallowed. The kHelp call
						// below has no handler, so a failure there propagates.
						System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("http://www.vendor.example/support.htm"));
					} catch (System.Exception) {
					}
					break;
				case "kAutoFit":
					this.subAutoFitColumns();
					break;
				case "kHelp":
					System.Diagnostics.Process.Start(mdlMain.gs_HelpURL);
					break;
				case "kLink":
					// The grid fields are copied to locals, passed by ref and assigned back in the
					// order QuickBooks, application, linked. The form then holds whatever grid the
					// routine left in each slot.
					linkedGrid = this.grdLinked;
					bqGrid = this.grdBQUnLinked;
					qbGrid = this.grdQuickBooksUnLinked;
					clsBQQBProcs.funLink(this.dmSelected, ref linkedGrid, ref bqGrid, ref qbGrid);
					this.grdQuickBooksUnLinked = qbGrid;
					this.grdBQUnLinked = bqGrid;
					this.grdLinked = linkedGrid;
					break;
				case "kUnLink":
					linkedGrid = this.grdLinked;
					bqGrid = this.grdBQUnLinked;
					qbGrid = this.grdQuickBooksUnLinked;
					clsBQQBProcs.funUnLink(this.dmSelected, ref linkedGrid, ref bqGrid, ref qbGrid);
					this.grdQuickBooksUnLinked = qbGrid;
					this.grdBQUnLinked = bqGrid;
					this.grdLinked = linkedGrid;
					break;
				case "kRefresh":
					this.subRefreshGrids();
					break;
				case "kClose":
					this.Close();
					break;
			}
		}
		
		/// <summary>
		/// Applies one style to all three grids, chosen by the current checked state of the
		/// kAutoFit button.
		/// </summary>
		private void subAutoFitColumns()
		{
			
			if (((StateButtonTool) TB.Tools["kAutoFit"]).Checked) {
				this.grdLinked.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
				this.grdBQUnLinked.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
				this.grdQuickBooksUnLinked.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns;
			}
			else {
				this.grdLinked.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.None;
				this.grdBQUnLinked.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.None;
				this.grdQuickBooksUnLinked.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.None;
			}
		}
		
		private void subRefreshGrids()
		{
			bool blnActiveOnly;
			
			// Refresh and the module list are disabled while data loads so neither can start
			// another load or switch modules mid-load. They are enabled again at the end, also when
			// something in between throws.
			this.TB.Tools["kRefresh"].SharedProps.Enabled = false;
			this.TB.Tools["kData"].SharedProps.Enabled = false;
			try {
				// The text is trimmed before matching. With an unmatched text dmSelected keeps its
				// old value, so the old module is reloaded.
				string cMode = ((ComboBoxTool) TB.Tools["kData"]).Text.Trim();
				switch (cMode) {
					case "Job Codes":
						this.dmSelected = mdlDecl.DataModule.Activity;
						break;
					case "Account Codes":
						this.dmSelected = mdlDecl.DataModule.Expense;
						break;
					case "Employees":
						this.dmSelected = mdlDecl.DataModule.Employee;
						break;
					case "Clients":
						this.dmSelected = mdlDecl.DataModule.Client;
						break;
					case "Vendors":
						this.dmSelected = mdlDecl.DataModule.Vendor;
						break;
					case "Projects":
						this.dmSelected = mdlDecl.DataModule.Project;
						break;
					case "Time records":
						this.dmSelected = mdlDecl.DataModule.TimeEntry;
						break;
					case "Invoices":
						this.dmSelected = mdlDecl.DataModule.Invoice;
						break;
					case "Payments":
						this.dmSelected = mdlDecl.DataModule.Payment;
						break;
				}
			
				UltraGrid linkedGrid = this.grdLinked;
				UltraGrid bqGrid = this.grdBQUnLinked;
				UltraGrid qbGrid = this.grdQuickBooksUnLinked;
				// Reloads all three grids for dmSelected, using the same ref hand-back as link and
				// unlink.
				clsBQQBProcs.funGetData(this.dmSelected, ref linkedGrid, ref bqGrid, ref qbGrid);
				this.grdQuickBooksUnLinked = qbGrid;
				this.grdBQUnLinked = bqGrid;
				this.grdLinked = linkedGrid;
			
				// Saved checkbox states are restored only for group boxes that are visible. Each
				// one is stored per module under the combo text.
				if (this.gbMatch.Visible) {
					// The value is read twice, once to test for empty and once to convert. An
					// empty value means false, and "True" means checked. Text that is not a
					// boolean makes Convert.ToBoolean throw, but the finally block still
					// re-enables the tools.
					if (StringType.StrCmp(clsProcs.funGetDbValue(cMode, "chkAOMActive_ACTIVE", "", System.Convert.ToString(false)), string.Empty, false) != 0) {
						blnActiveOnly = System.Convert.ToBoolean(clsProcs.funGetDbValue(cMode, "chkAOMActive_ACTIVE", "", System.Convert.ToString(false)));
					}
					else {
						blnActiveOnly = false;
					}
					this.chkAOMActive.Checked = blnActiveOnly;
					// The handler is called directly with the checkbox as sender and null
					// EventArgs. Setting Checked alone may not raise it when the value is
					// unchanged.
					this.chkAOMActive_CheckedChanged(this.chkAOMActive, null);
				}
				// This one group box decides whether both unmatched checkboxes, for the
				// application and for QuickBooks, are restored.
				if (this.gbAOAUnmatch.Visible) {
					if (StringType.StrCmp(clsProcs.funGetDbValue(cMode, "chkAOUMActive_ACTIVE", "", System.Convert.ToString(false)), string.Empty, false) != 0) {
						blnActiveOnly = System.Convert.ToBoolean(clsProcs.funGetDbValue(cMode, "chkAOUMActive_ACTIVE", "", System.Convert.ToString(false)));
					}
					else {
						blnActiveOnly = false;
					}
					this.chkAOUMActive.Checked = blnActiveOnly;
					// The same handler serves all three checkboxes. Only the sender tells them
					// apart.
					this.chkAOMActive_CheckedChanged(this.chkAOUMActive, null);
				
					if (StringType.StrCmp(clsProcs.funGetDbValue(cMode, "chkQBUMActive_ACTIVE", "", System.Convert.ToString(false)), string.Empty, false) != 0) {
						blnActiveOnly = System.Convert.ToBoolean(clsProcs.funGetDbValue(cMode, "chkQBUMActive_ACTIVE", "", System.Convert.ToString(false)));
					}
					else {
						blnActiveOnly = false;
					}
					this.chkQBUMActive.Checked = blnActiveOnly;
					this.chkAOMActive_CheckedChanged(this.chkQBUMActive, null);
				}
			} finally {
				this.TB.Tools["kRefresh"].SharedProps.Enabled = true;
				this.TB.Tools["kData"].SharedProps.Enabled = true;
			}
		}
		
		/// <summary>
		/// The handler does not set Cancel, so closing always goes on. QuickBooks is disconnected
		/// first, then the application database.
		/// </summary>
		private void frmMainQBLink_Closing(System.Object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
		{
			clsLink.funDisConnectQB();
			clsLink.funDisConnectBQ();
		}
	}
}
