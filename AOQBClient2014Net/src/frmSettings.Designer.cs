using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinTree;

namespace AOQBClient2014Net
{
	public partial class frmSettings
	{
		private UltraTree tvMain;
		private UltraTabControl tabSettings;
		private UltraGrid grdInvItems;
		private Label Label10;
		private Label Label11;
		private Label Label14;
		private Label Label17;
		private Label lblPAInfo;
		private Label lblVersion;
		private CheckBox chkIgnoreLastSync;
		private TextBox txtQBDB;
		private UltraTabPageControl _UltraTabPageControl7;
		private UltraTabPageControl _UltraTabPageControl8;
		private UltraGrid _grdProjects;
		private UltraGrid _grdItems;
		private UltraGrid _grdConType;
		private UltraCombo _cmbClassItems;
		private UltraCombo _cmbClassProjects;
		private UltraCombo _cmbInvVendorID;
		private UltraCombo _cmbPAPG;
		private UltraCombo _cmbPAProject;
		private UltraCombo _cmbPAItem1;
		private UltraCombo _cmbPAItem2;
		private UltraCombo _cmbPAItem3;
		private UltraCombo _cmbPAItem4;
		private UltraCombo _cmbPAItem5;
		private UltraCombo _cmbPAItem6;
		private UltraCombo _cmbPAItem7;
		private UltraCombo _cmbPAItem8;
		private UltraCombo _cmbPAItem9;
		private UltraCombo _cmbPAItem10;
		private UltraCombo _cmbPAItem11;
		private UltraCombo _cmbPAItem12;
		private UltraCombo _cmbFilter4a;
		private UltraCombo _cmbFilter4b;
		private UltraCombo _cmbPayrollItems10;
		private UltraCombo _cmbPayrollItems11;
		private UltraCombo _cmbClassPG;
		private UltraCombo _cmbClassIG;
		private UltraTextEditor _txtConType;

		private static T Place<T>(Control parent, T control, int x, int y, int width, int height) where T : Control
		{
			control.SetBounds(x, y, width, height);
			parent.Controls.Add(control);
			return control;
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.tvMain = new UltraTree { Dock = DockStyle.Left, Width = 170 };
			this.tabSettings = new UltraTabControl { Dock = DockStyle.Fill };
			UltraTabPageControl pgEmployees = this.tabSettings.Tabs.Add("Employees", "Employees").TabPage;
			UltraTabPageControl pgItems = this.tabSettings.Tabs.Add("Items", "Items").TabPage;
			UltraTabPageControl pgProjects = this.tabSettings.Tabs.Add("Projects", "Projects").TabPage;
			this.UltraTabPageControl7 = this.tabSettings.Tabs.Add("ProjectAccounting", "Project Accounting").TabPage;
			this.UltraTabPageControl8 = this.tabSettings.Tabs.Add("Contracts", "Contracts").TabPage;
			UltraTabPageControl pgCompany = this.tabSettings.Tabs.Add("Company", "Company File").TabPage;

			this.Label10 = Place(pgEmployees, new Label { Text = "Payroll items for " + mdlGProc.gs_AppName + " time, regular and overtime:" }, 10, 10, 600, 20);
			this.cmbPayrollItems10 = Place(pgEmployees, new UltraCombo(), 10, 35, 250, 21);
			this.cmbPayrollItems11 = Place(pgEmployees, new UltraCombo(), 280, 35, 250, 21);

			this.Label11 = Place(pgItems, new Label { Text = "QuickBooks items for " + mdlGProc.gs_AppName + " invoices and expenses, their class and vendor:" }, 10, 10, 600, 20);
			this.grdInvItems = Place(pgItems, new UltraGrid(), 10, 35, 300, 250);
			this.grdItems = Place(pgItems, new UltraGrid(), 320, 35, 300, 250);
			this.cmbClassItems = Place(pgItems, new UltraCombo(), 10, 295, 250, 21);
			this.cmbInvVendorID = Place(pgItems, new UltraCombo(), 280, 295, 250, 21);

			this.Label14 = Place(pgProjects, new Label { Text = "QuickBooks jobs for " + mdlGProc.gs_AppName + " projects, and the classes of projects and items:" }, 10, 10, 600, 20);
			this.grdProjects = Place(pgProjects, new UltraGrid(), 10, 35, 610, 250);
			this.cmbClassProjects = Place(pgProjects, new UltraCombo(), 10, 295, 190, 21);
			this.cmbClassPG = Place(pgProjects, new UltraCombo(), 215, 295, 190, 21);
			this.cmbClassIG = Place(pgProjects, new UltraCombo(), 420, 295, 190, 21);

			this.lblPAInfo = Place(this.UltraTabPageControl7, new Label { Text = mdlGProc.gs_AppName + " project accounting: the job, the project group and the twelve items:" }, 10, 10, 600, 20);
			this.cmbPAProject = Place(this.UltraTabPageControl7, new UltraCombo(), 10, 35, 250, 21);
			this.cmbPAPG = Place(this.UltraTabPageControl7, new UltraCombo(), 280, 35, 250, 21);
			this.cmbPAItem1 = Place(this.UltraTabPageControl7, new UltraCombo(), 10, 75, 190, 21);
			this.cmbPAItem2 = Place(this.UltraTabPageControl7, new UltraCombo(), 215, 75, 190, 21);
			this.cmbPAItem3 = Place(this.UltraTabPageControl7, new UltraCombo(), 420, 75, 190, 21);
			this.cmbPAItem4 = Place(this.UltraTabPageControl7, new UltraCombo(), 10, 105, 190, 21);
			this.cmbPAItem5 = Place(this.UltraTabPageControl7, new UltraCombo(), 215, 105, 190, 21);
			this.cmbPAItem6 = Place(this.UltraTabPageControl7, new UltraCombo(), 420, 105, 190, 21);
			this.cmbPAItem7 = Place(this.UltraTabPageControl7, new UltraCombo(), 10, 135, 190, 21);
			this.cmbPAItem8 = Place(this.UltraTabPageControl7, new UltraCombo(), 215, 135, 190, 21);
			this.cmbPAItem9 = Place(this.UltraTabPageControl7, new UltraCombo(), 420, 135, 190, 21);
			this.cmbPAItem10 = Place(this.UltraTabPageControl7, new UltraCombo(), 10, 165, 190, 21);
			this.cmbPAItem11 = Place(this.UltraTabPageControl7, new UltraCombo(), 215, 165, 190, 21);
			this.cmbPAItem12 = Place(this.UltraTabPageControl7, new UltraCombo(), 420, 165, 190, 21);

			this.Label17 = Place(this.UltraTabPageControl8, new Label { Text = mdlGProc.gs_AppName + " contract types to send, and the filters:" }, 10, 10, 600, 20);
			this.grdConType = new UltraGrid { Size = new Size(300, 150) };
			this.txtConType = Place(this.UltraTabPageControl8, new UltraTextEditor { ReadOnly = true }, 10, 35, 300, 21);
			this.txtConType.ButtonsRight.Add(new DropDownEditorButton("ConType") { Control = this.grdConType });
			this.cmbFilter4a = Place(this.UltraTabPageControl8, new UltraCombo(), 10, 75, 190, 21);
			this.cmbFilter4b = Place(this.UltraTabPageControl8, new UltraCombo(), 215, 75, 190, 21);

			this.txtQBDB = Place(pgCompany, new TextBox { ReadOnly = true }, 10, 10, 600, 20);
			this.chkIgnoreLastSync = Place(pgCompany, new CheckBox { Text = "Ignore the last synchronization date", Visible = false }, 10, 40, 300, 20);
			this.lblVersion = Place(pgCompany, new Label(), 10, 70, 300, 20);

			this.ClientSize = new Size(820, 420);
			this.Controls.Add(this.tabSettings);
			this.Controls.Add(this.tvMain);
			this.Name = "frmSettings";
			this.StartPosition = FormStartPosition.Manual;
			this.ResumeLayout(false);
		}
	}
}
