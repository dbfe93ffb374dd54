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
		/// Returns a single shared instance and builds a new one if none exists or the last one was
		/// disposed. The flag is set only while the constructor runs, so code that checks it can
		/// tell it is being called during default-instance creation.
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
			// A stored State of "2" means the window closed maximized. Any other value restores
			// the saved bounds, with defaults of 0,0 for position and 750x550 for size when no
			// value is stored.
			if (!(System.Convert.ToString(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "State", "0")) == System.Convert.ToString("2"))) {
				this.SetBounds(System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Left", "0")), System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Top", "0")), System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Width", "750")), System.Convert.ToInt32(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "Height", "550")));
			}
			else {
				this.WindowState = FormWindowState.Maximized;
			}
			// Lets pending window messages run so the new bounds or maximized state take effect
			// before the toolbar and grids are set up.
			System.Windows.Forms.Application.DoEvents();
			
			// Only Bottom, which Closed stores as its number, moves the toolbar; any other stored
			// value leaves it at its designer position.
			if (System.Convert.ToString(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "DockedPosition", "Top")) == System.Convert.ToString((int) Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom)) {
				TB.Toolbars[0].DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			}
			
			((StateButtonTool) TB.Tools["kAutoFit"]).Checked = System.Convert.ToBoolean(mdlGeneralModule.gf_GetRegSetting("AO2014", this.Name, "kAutoFit", System.Convert.ToString(true)));
			
			mdlGProc.gp_SetTabs(tcLinkUnLink);
			subSetGridLayout();
			subSetLabelColor();
			
			this.Label1.Text = "Matched " + mdlMain.gs_AppName + " and QuickBooks records";
			this.ulblBQFileC.Text = mdlMain.gs_AppName + " File:";
			this.Label2.Text = "Unmatched " + mdlMain.gs_AppName + " records ";
			this.Text = mdlMain.gs_AppName + " <---> QuickBooks  Smart Match";
		}
		
		private void frmMain_Load(System.Object eventSender, System.EventArgs eventArgs)
		{
			this.ulblQBFile.Text = QBVars.QB.SessionManager.GetCurrentCompanyFileName();
			this.ulblBQFile.Text = mdlDecl.Global.Database;
			
			// If the link tables cannot be created, the form closes and blnIsLoading keeps its
			// earlier value.
			if ((clsBQQBProcs.funCreateTables() == false)) {
				this.Close();
			}
			else {
				ComboBoxTool mytool = new ComboBoxTool("Modules");
				mytool = ((ComboBoxTool) (TB.Tools["kData"]));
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
				// The list names added here must match the cases in subRefreshGrids exactly,
				// because that method maps them to data modules by text.
				mytool.Text = "Employees";
				List = null;
				this.dmSelected = mdlDecl.DataModule.Employee;
				
				this.grdLinked.DataSource = mdlDecl.LinkedTables.Employee;
				this.grdBQUnLinked.DataSource = mdlDecl.AOTables.Employee;
				this.grdQuickBooksUnLinked.DataSource = mdlDecl.QBTables.Employee;
				
				this.blnIsLoading = false;
			}
		}
		
		private void frmMain_Closed(System.Object eventSender, System.EventArgs eventArgs)
		{
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			
			// Un-minimizes before saving so the bounds read below belong to the restored window,
			// not the minimized one.
			if (this.WindowState == System.Windows.Forms.FormWindowState.Minimized) {
				this.WindowState = System.Windows.Forms.FormWindowState.Normal;
			}
			
			if (this.WindowState != System.Windows.Forms.FormWindowState.Maximized) {
				string argsection = "AO2014";
				string argkey = this.Name;
				string argvalue = "Top";
				object argdefaultvalue = this.Top;
				// The helper takes every argument by ref, so each value is copied back afterwards
				// in case the helper changed it. The form name is written back as well, because it
				// is the registry key.
				mdlGeneralModule.gf_SaveRegSetting(ref argsection, ref argkey, ref argvalue, ref argdefaultvalue);
				this.Top = System.Convert.ToInt32(argdefaultvalue);
				this.Name = argkey;
				string argsection1 = "AO2014";
				string argkey1 = this.Name;
				string argvalue1 = "Height";
				object argdefaultvalue1 = this.Height;
				mdlGeneralModule.gf_SaveRegSetting(ref argsection1, ref argkey1, ref argvalue1, ref argdefaultvalue1);
				this.Height = System.Convert.ToInt32(argdefaultvalue1);
				this.Name = argkey1;
				string argsection2 = "AO2014";
				string argkey2 = this.Name;
				string argvalue2 = "Width";
				object argdefaultvalue2 = this.Width;
				mdlGeneralModule.gf_SaveRegSetting(ref argsection2, ref argkey2, ref argvalue2, ref argdefaultvalue2);
				this.Width = System.Convert.ToInt32(argdefaultvalue2);
				this.Name = argkey2;
				string argsection3 = "AO2014";
				string argkey3 = this.Name;
				string argvalue3 = "Left";
				object argdefaultvalue3 = this.Left;
				mdlGeneralModule.gf_SaveRegSetting(ref argsection3, ref argkey3, ref argvalue3, ref argdefaultvalue3);
				this.Left = System.Convert.ToInt32(argdefaultvalue3);
				this.Name = argkey3;
				string argsection4 = "AO2014";
				string argkey4 = this.Name;
				string argvalue4 = "State";
				// "0" marks a normal window on the next load. Only the maximized branch writes
				// "2", and in that case the bounds are not saved, so the last normal bounds are
				// kept.
				object argdefaultvalue4 = "0";
				mdlGeneralModule.gf_SaveRegSetting(ref argsection4, ref argkey4, ref argvalue4, ref argdefaultvalue4);
				this.Name = argkey4;
			}
			else if (this.WindowState == System.Windows.Forms.FormWindowState.Maximized) {
				string argsection5 = "AO2014";
				string argkey5 = this.Name;
				string argvalue5 = "State";
				object argdefaultvalue5 = "2";
				mdlGeneralModule.gf_SaveRegSetting(ref argsection5, ref argkey5, ref argvalue5, ref argdefaultvalue5);
				this.Name = argkey5;
			}
			
			string argsection6 = "AO2014";
			string argkey6 = this.Name;
			string argvalue6 = "DockedPosition";
			UltraToolbar toolbar = TB.Toolbars[0];
			object argdefaultvalue6 = toolbar.DockedPosition;
			mdlGeneralModule.gf_SaveRegSetting(ref argsection6, ref argkey6, ref argvalue6, ref argdefaultvalue6);
			// The position was boxed as the enum and may come back as another type, so it is
			// converted through its integer value.
			toolbar.DockedPosition = (Infragistics.Win.UltraWinToolbars.DockedPosition) System.Convert.ToInt32(argdefaultvalue6);
			this.Name = argkey6;
			
			string argsection7 = "AO2014";
			string argkey7 = this.Name;
			string argvalue7 = "kAutoFit";
			StateButtonTool autoFitTool = (StateButtonTool) TB.Tools["kAutoFit"];
			object argdefaultvalue7 = autoFitTool.Checked;
			mdlGeneralModule.gf_SaveRegSetting(ref argsection7, ref argkey7, ref argvalue7, ref argdefaultvalue7);
			autoFitTool.Checked = System.Convert.ToBoolean(argdefaultvalue7);
			this.Name = argkey7;
			
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		
		private void tcLinkUnLink_SelectedTabChanged(System.Object eventSender, Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs eventArgs)
		{
			string tb = this.tcLinkUnLink.SelectedTab.Key;
			switch (tb) {
				// On the Link tab only unlinking is offered, and on the UnLink tab only linking is
				// offered. Only the UnLink tab resizes its grids.
				case "Link":
					UltraToolbarsManager setupmenu = this.TB;
					setupmenu.Tools["kLink"].SharedProps.Enabled = false;
					setupmenu.Tools["kUnLink"].SharedProps.Enabled = true;
					setupmenu = null;
					break;
				case "UnLink":
					UltraToolbarsManager setupmenu1 = this.TB;
					setupmenu1.Tools["kLink"].SharedProps.Enabled = true;
					setupmenu1.Tools["kUnLink"].SharedProps.Enabled = false;
					setupmenu1 = null;
					this.subResizeGrids();
					break;
			}
		}
		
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
						// A failure to open the support page is caught and discarded so the form
						// stays open.
						System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("http://www.vendor.example/support.htm"));
					} catch (System.Exception exc) {
						ProjectData.SetProjectError(exc);
						ProjectData.ClearProjectError();
					}
					break;
				case "kAutoFit":
					this.subAutoFitColumns();
					break;
				case "kHelp":
					System.Diagnostics.Process.Start(mdlMain.gs_HelpURL);
					break;
				case "kLink":
					linkedGrid = this.grdLinked;
					bqGrid = this.grdBQUnLinked;
					qbGrid = this.grdQuickBooksUnLinked;
					// The grids are passed by ref so funLink may replace them, and whatever comes
					// back is stored in the form's fields.
					clsBQQBProcs.funLink(this.dmSelected, ref linkedGrid, ref bqGrid, ref qbGrid);
					this.grdQuickBooksUnLinked = qbGrid;
					this.grdBQUnLinked = bqGrid;
					this.grdLinked = linkedGrid;
					break;
				case "kUnLink":
					linkedGrid = this.grdLinked;
					bqGrid = this.grdBQUnLinked;
					qbGrid = this.grdQuickBooksUnLinked;
					// Same by-ref exchange as linking, but undoing the pairing.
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
			bool flag;
			
			UltraToolbarsManager setupmenu = this.TB;
			// Refresh and the module list are disabled while data loads so neither can start
			// another load or switch modules mid-load. They are enabled again at the end, also when
			// something in between throws.
			setupmenu.Tools["kRefresh"].SharedProps.Enabled = false;
			setupmenu.Tools["kData"].SharedProps.Enabled = false;
			setupmenu = null;
			try {
				string cMode = ((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim();
				// Text that matches none of these cases leaves dmSelected unchanged, so the previous
				// module is loaded again.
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
				// Loads all three grids for the chosen module. They are passed by ref because the call
				// may substitute grid objects.
				clsBQQBProcs.funGetData(this.dmSelected, ref linkedGrid, ref bqGrid, ref qbGrid);
				this.grdQuickBooksUnLinked = qbGrid;
				this.grdBQUnLinked = bqGrid;
				this.grdLinked = linkedGrid;
			
				if (this.gbMatch.Visible) {
					// A stored setting that is an empty string counts as false. Any other value goes
					// through Convert.ToBoolean, which throws if the text is not "True" or "False" in
					// any case.
					if (StringType.StrCmp(clsProcs.funGetDbValue(((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim(), "chkAOMActive_ACTIVE", "", System.Convert.ToString(false)), string.Empty, false) != 0) {
						flag = System.Convert.ToBoolean(clsProcs.funGetDbValue(((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim(), "chkAOMActive_ACTIVE", "", System.Convert.ToString(false)));
					}
					else {
						flag = false;
					}
					this.chkAOMActive.Checked = flag;
					// The handler is called directly because setting Checked to its current value does
					// not raise the event. It is passed the box as sender, with null event args.
					this.chkAOMActive_CheckedChanged(this.chkAOMActive, null);
				}
				if (this.gbAOAUnmatch.Visible) {
					if (StringType.StrCmp(clsProcs.funGetDbValue(((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim(), "chkAOUMActive_ACTIVE", "", System.Convert.ToString(false)), string.Empty, false) != 0) {
						flag = System.Convert.ToBoolean(clsProcs.funGetDbValue(((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim(), "chkAOUMActive_ACTIVE", "", System.Convert.ToString(false)));
					}
					else {
						flag = false;
					}
					this.chkAOUMActive.Checked = flag;
					// The same handler serves all three boxes, with the box as sender.
					this.chkAOMActive_CheckedChanged(this.chkAOUMActive, null);
				
					if (StringType.StrCmp(clsProcs.funGetDbValue(((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim(), "chkQBUMActive_ACTIVE", "", System.Convert.ToString(false)), string.Empty, false) != 0) {
						flag = System.Convert.ToBoolean(clsProcs.funGetDbValue(((TextBoxTool) ((ComboBoxTool) TB.Tools["kData"])).Text.Trim(), "chkQBUMActive_ACTIVE", "", System.Convert.ToString(false)));
					}
					else {
						flag = false;
					}
					this.chkQBUMActive.Checked = flag;
					this.chkAOMActive_CheckedChanged(this.chkQBUMActive, null);
				}
			} finally {
				UltraToolbarsManager setupmenu1 = this.TB;
				setupmenu1.Tools["kRefresh"].SharedProps.Enabled = true;
				setupmenu1.Tools["kData"].SharedProps.Enabled = true;
				setupmenu1 = null;
			}
		}
		
		private void frmMainQBLink_Closing(System.Object eventSender, System.ComponentModel.CancelEventArgs eventArgs)
		{
			// Both connections are closed while the form is still closing, before the Closed
			// handler saves the window settings.
			clsLink.funDisConnectQB();
			clsLink.funDisConnectBQ();
		}
	}
}
