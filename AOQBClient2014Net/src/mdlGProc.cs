using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using Infragistics.Win.UltraWinTabControl;

namespace AOQBClient2014Net
{
	/// <summary>
	/// The program's shared state and the routines that stand nowhere else; the registry routines and
	/// the error handler are BQInstrument2014's mdlGeneralModule.
	/// </summary>
	public static class mdlGProc
	{
		public static SqliteConnection cnGlobal = new SqliteConnection();
		public static string gs_AppName;
		// The path of the AO database.
		public static string g_strConnectString;
		public static string gs_Country;

		/// <summary>
		/// Opens cnGlobal on the AO database when blnOpen is true, and closes it when false.
		/// </summary>
		public static void gp_cnGlobal(bool blnOpen)
		{
			if (blnOpen) {
				if (cnGlobal.State != ConnectionState.Open) {
					cnGlobal.ConnectionString = "Data Source=" + g_strConnectString + ";FailIfMissing=True";
					cnGlobal.Open();
				}
			} else if (cnGlobal.State == ConnectionState.Open) {
				cnGlobal.Close();
			}
		}

		/// <summary>
		/// Gives a tab control the programs' tab look and opens its first tab.
		/// </summary>
		public static void gp_SetTabs(UltraTabControl tabControl)
		{
			tabControl.SizeMode = TabSizeMode.Fixed;
			tabControl.ItemSize = new Size(100, 22);
			if (tabControl.Tabs.Count > 0) {
				tabControl.SelectedTab = tabControl.Tabs[0];
			}
		}

		/// <summary>
		/// Gives the position that centres a window of the given size on the screen.
		/// </summary>
		public static void gp_GetDefaultXY(int intWidth, int intHeight, ref int intX, ref int intY)
		{
			Rectangle area = Screen.PrimaryScreen.WorkingArea;
			intX = area.Left + Math.Max(0, (area.Width - intWidth) / 2);
			intY = area.Top + Math.Max(0, (area.Height - intHeight) / 2);
		}
	}
}
