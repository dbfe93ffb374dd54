using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinToolbars;

namespace AOQBSmartMatch2014
{
	internal partial class frmMainQBLink
	{
		private static frmMainQBLink m_vb6FormDefInstance;
		private static bool m_InitializingDefInstance;
		private mdlDecl.DataModule dmSelected;
		private bool blnIsLoading = true;

		public frmMainQBLink()
		{
			InitializeComponent();
			subInitializeForm();
		}

		// The grids take the kAutoFit state they open with.
		private void subSetGridLayout()
		{
			subAutoFitColumns();
		}

		private void subSetLabelColor()
		{
			Label1.ForeColor = Color.Navy;
			Label2.ForeColor = Color.Navy;
			ulblBQFileC.ForeColor = Color.Navy;
			ulblBQFile.ForeColor = Color.DarkGreen;
			ulblQBFile.ForeColor = Color.DarkGreen;
		}

		// The two unmatched grids share the page's width.
		private void subResizeGrids()
		{
			const int intGap = 8;
			Size size = grdBQUnLinked.Parent.ClientSize;
			int intWidth = (size.Width - 3 * intGap) / 2;
			grdBQUnLinked.SetBounds(intGap, grdBQUnLinked.Top, intWidth, size.Height - grdBQUnLinked.Top - intGap);
			grdQuickBooksUnLinked.SetBounds(grdBQUnLinked.Right + intGap, grdBQUnLinked.Top, intWidth, grdBQUnLinked.Height);
		}

		/// <summary>
		/// Serves the three active-only boxes: the box's grid shows only active records when it is
		/// checked, all when not. A user's change (event args given) is stored for the module.
		/// </summary>
		private void chkAOMActive_CheckedChanged(object sender, System.EventArgs e)
		{
			CheckBox chk = (CheckBox) sender;
			UltraGrid grid = chk == chkAOMActive ? grdLinked : chk == chkAOUMActive ? grdBQUnLinked : grdQuickBooksUnLinked;
			DataTable dtTable = grid.DataSource as DataTable;
			if (dtTable != null) {
				dtTable.DefaultView.RowFilter = chk.Checked ? "Active = true" : "";
			}
			if (e != null && !blnIsLoading) {
				clsProcs.subSetDbValue(((ComboBoxTool) TB.Tools["kData"]).Text.Trim(), chk.Name + "_ACTIVE", "", chk.Checked.ToString());
			}
		}
	}
}
