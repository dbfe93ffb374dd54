using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinToolbars;

namespace AOQBSmartMatch2014
{
	internal partial class frmMainQBLink
	{
		private UltraToolbarsManager TB;
		private UltraTabControl tcLinkUnLink;
		private UltraGrid grdLinked;
		private UltraGrid grdBQUnLinked;
		private UltraGrid grdQuickBooksUnLinked;
		private UltraGroupBox gbMatch;
		private UltraGroupBox gbAOAUnmatch;
		private CheckBox chkAOMActive;
		private CheckBox chkAOUMActive;
		private CheckBox chkQBUMActive;
		private UltraLabel Label1;
		private UltraLabel Label2;
		private UltraLabel ulblQBFile;
		private UltraLabel ulblBQFileC;
		private UltraLabel ulblBQFile;

		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.tcLinkUnLink = new UltraTabControl { Dock = DockStyle.Fill };
			UltraTabPageControl pgLink = this.tcLinkUnLink.Tabs.Add("Link", "Matched").TabPage;
			UltraTabPageControl pgUnLink = this.tcLinkUnLink.Tabs.Add("UnLink", "Unmatched").TabPage;
			this.tcLinkUnLink.SelectedTabChanged += this.tcLinkUnLink_SelectedTabChanged;

			this.grdLinked = new UltraGrid { Dock = DockStyle.Fill };
			this.Label1 = new UltraLabel { Dock = DockStyle.Top, Height = 20 };
			this.gbMatch = new UltraGroupBox { Dock = DockStyle.Top, Height = 45 };
			this.chkAOMActive = new CheckBox { Name = "chkAOMActive", Text = "Active records only", Location = new Point(10, 18), AutoSize = true };
			this.chkAOMActive.CheckedChanged += this.chkAOMActive_CheckedChanged;
			this.gbMatch.Controls.Add(this.chkAOMActive);
			pgLink.Controls.AddRange(new Control[] { this.grdLinked, this.gbMatch, this.Label1 });

			this.grdBQUnLinked = new UltraGrid { Location = new Point(8, 70), Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left };
			this.grdQuickBooksUnLinked = new UltraGrid { Location = new Point(300, 70), Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left };
			this.Label2 = new UltraLabel { Dock = DockStyle.Top, Height = 20 };
			this.gbAOAUnmatch = new UltraGroupBox { Dock = DockStyle.Top, Height = 45 };
			this.chkAOUMActive = new CheckBox { Name = "chkAOUMActive", Text = "Active records only", Location = new Point(10, 18), AutoSize = true };
			this.chkQBUMActive = new CheckBox { Name = "chkQBUMActive", Text = "Active QuickBooks records only", Location = new Point(300, 18), AutoSize = true };
			this.chkAOUMActive.CheckedChanged += this.chkAOMActive_CheckedChanged;
			this.chkQBUMActive.CheckedChanged += this.chkAOMActive_CheckedChanged;
			this.gbAOAUnmatch.Controls.AddRange(new Control[] { this.chkAOUMActive, this.chkQBUMActive });
			pgUnLink.Controls.AddRange(new Control[] { this.grdBQUnLinked, this.grdQuickBooksUnLinked, this.gbAOAUnmatch, this.Label2 });

			this.ulblQBFile = new UltraLabel { Dock = DockStyle.Top, Height = 20 };
			this.ulblBQFile = new UltraLabel { Dock = DockStyle.Top, Height = 20 };
			this.ulblBQFileC = new UltraLabel { Dock = DockStyle.Top, Height = 20 };
			this.Controls.AddRange(new Control[] { this.tcLinkUnLink, this.ulblQBFile, this.ulblBQFile, this.ulblBQFileC });

			this.TB = new UltraToolbarsManager { DockWithinContainer = this };
			ComboBoxTool kData = new ComboBoxTool("kData");
			kData.SharedProps.Caption = "Modules";
			StateButtonTool kAutoFit = new StateButtonTool("kAutoFit");
			kAutoFit.SharedProps.Caption = "Auto Fit";
			ButtonTool kRefresh = new ButtonTool("kRefresh");
			kRefresh.SharedProps.Caption = "Refresh";
			ButtonTool kLink = new ButtonTool("kLink");
			kLink.SharedProps.Caption = "Link";
			kLink.SharedProps.Enabled = false;
			ButtonTool kUnLink = new ButtonTool("kUnLink");
			kUnLink.SharedProps.Caption = "UnLink";
			ButtonTool kHelp = new ButtonTool("kHelp");
			kHelp.SharedProps.Caption = "Help";
			ButtonTool kSupport = new ButtonTool("kSupport");
			kSupport.SharedProps.Caption = "Support";
			ButtonTool kClose = new ButtonTool("kClose");
			kClose.SharedProps.Caption = "Close";
			ToolBase[] tools = { kData, kRefresh, kAutoFit, kLink, kUnLink, kHelp, kSupport, kClose };
			this.TB.Tools.AddRange(tools);
			this.TB.Toolbars.Add(new UltraToolbar("Main"));
			this.TB.Toolbars[0].Tools.AddRange(tools);
			this.TB.ToolClick += this.TB_ToolClick;

			this.ClientSize = new Size(734, 511);
			this.Name = "frmMainQBLink";
			this.StartPosition = FormStartPosition.Manual;
			this.Load += this.frmMain_Load;
			this.Closing += this.frmMainQBLink_Closing;
			this.Closed += this.frmMain_Closed;
			this.ResumeLayout(false);
		}
	}
}
