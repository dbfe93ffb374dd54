using System;
using System.Windows.Forms;

namespace AOQBSmartMatch2014
{
	internal static class mdlMain
	{
		public static string gs_AppName = "Practice Manager";
		public static string gs_HelpURL = "http://www.vendor.example/help.htm";

		/// <summary>
		/// Connects QuickBooks and the AO database whose path is the first argument, then shows Smart Match.
		/// </summary>
		[STAThread]
		private static void Main(string[] args)
		{
			mdlDecl.Global.Database = args.Length > 0 ? args[0] : "";
			Application.EnableVisualStyles();
			if (clsLink.funConnectQB() && clsLink.funConnectBQ()) {
				Application.Run(frmMainQBLink.DefInstance);
			}
		}
	}
}
