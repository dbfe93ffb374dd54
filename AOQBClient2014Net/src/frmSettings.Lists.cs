using System.Collections.Generic;
using System.Data;
using Microsoft.VisualBasic.CompilerServices;
using Mono.Data.Sqlite;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinEditors;

namespace AOQBClient2014Net
{
	public partial class frmSettings
	{
		private bool blnIsLoading;
		private AOQBClient2014.CAOQBBridge objQB;
		private bool m_blnErrOccured;
		private int m_intQBHostVer;
		private string fs_CompanyFileName = "";
		// Set by a user's edit, not by the form's own loading.
		private bool fb_DataHasChanged;

		/// <summary>
		/// A node for each settings section, that is each tabSettings page, and the Send node.
		/// </summary>
		private void FilltvMain()
		{
			for (int intTab = 0; intTab < tabSettings.Tabs.Count; intTab++) {
				tvMain.Nodes.Add(tabSettings.Tabs[intTab].Key, tabSettings.Tabs[intTab].TabPage.Text);
			}
			tvMain.Nodes.Add("Send", "Send");
		}

		private void LstModulesClick(string strModule)
		{
			tabSettings.SelectedTab = tabSettings.Tabs[strModule];
		}

		/// <summary>
		/// Binds each combo and grid to the QuickBooks list its name names, each to its own copy so
		/// that their selections stay apart, and grdConType to the database's contract types.
		/// </summary>
		private void fp_FloodOtherCombos()
		{
			DataTable dtItems = objQB.GetQBList("Item");
			grdInvItems.DataSource = dtItems;
			grdItems.DataSource = dtItems.Copy();
			fp_BindCombos(dtItems, cmbPAItem1, cmbPAItem2, cmbPAItem3, cmbPAItem4, cmbPAItem5, cmbPAItem6, cmbPAItem7, cmbPAItem8, cmbPAItem9, cmbPAItem10, cmbPAItem11, cmbPAItem12);
			fp_BindCombos(objQB.GetQBList("Class"), cmbClassItems, cmbClassProjects, cmbClassPG, cmbClassIG);
			fp_BindCombos(objQB.GetQBList("Vendor"), cmbInvVendorID);
			DataTable dtCustomers = objQB.GetQBList("Customer");
			grdProjects.DataSource = dtCustomers;
			fp_BindCombos(dtCustomers, cmbPAProject, cmbPAPG);
			fp_BindCombos(objQB.GetQBList("PayrollItemWage"), cmbPayrollItems10, cmbPayrollItems11);

			DataTable dtContractTypes = new DataTable("ContractTypes");
			new SqliteDataAdapter("SELECT ContractTypeID, ContractType FROM ContractTypes ORDER BY ContractType", mdlGProc.cnGlobal).Fill(dtContractTypes);
			grdConType.DataSource = dtContractTypes;
		}

		private static void fp_BindCombos(DataTable dtList, params UltraCombo[] combos)
		{
			foreach (UltraCombo cmb in combos) {
				cmb.DataSource = dtList.Copy();
			}
		}

		// Lays a list out: the columns fitted to its width and the id column hidden.
		private static void fp_LayoutList(InitializeLayoutEventArgs e, string strIdColumn)
		{
			e.Layout.AutoFitStyle = AutoFitStyle.ResizeAllColumns;
			UltraGridColumn idColumn = e.Layout.Bands[0].Columns[strIdColumn];
			if (idColumn != null) {
				idColumn.Hidden = true;
			}
		}

		private void grdProjects_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void cmbClassProjects_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void cmbACInc_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void cmbPAProject_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void cmbPAItem1_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void cmbPayroll_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void cmbClassPG_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ListID"); }
		private void grdConType_InitializeLayout(object sender, InitializeLayoutEventArgs e) { fp_LayoutList(e, "ContractTypeID"); }

		// A change counts as a user's edit only once loading is over.
		private void fp_UserChanged()
		{
			if (!blnIsLoading) {
				fb_DataHasChanged = true;
			}
		}

		private void grdProjects_AfterSelectChange(object sender, AfterSelectChangeEventArgs e) { fp_UserChanged(); }
		private void cmbPAProject_AfterCloseUp(object sender, System.EventArgs e) { fp_UserChanged(); }
		private void cmbPAProject_LostFocus(object sender, System.EventArgs e) { fp_UserChanged(); }
		private void cmbClassPG_AfterCloseUp(object sender, System.EventArgs e) { fp_UserChanged(); }
		private void cmbClassPG_LostFocus(object sender, System.EventArgs e) { fp_UserChanged(); }
		private void cmbClassIG_AfterCloseUp(object sender, System.EventArgs e) { fp_UserChanged(); }
		private void cmbClassIG_LostFocus(object sender, System.EventArgs e) { fp_UserChanged(); }

		// The contract types chosen in the drop-down grid go into the text box.
		private void txtConType_AfterEditorButtonCloseUp(object sender, EditorButtonEventArgs e)
		{
			List<string> lstTypes = new List<string>();
			foreach (UltraGridRow row in grdConType.Selected.Rows) {
				lstTypes.Add(Conversions.ToString(row.Cells["ContractType"].Value));
			}
			txtConType.Text = string.Join(", ", lstTypes);
		}
	}
}
