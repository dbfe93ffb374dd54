using System;
using System.Windows.Forms;

namespace AOQBClient2014Net
{
	internal static class Program
	{
		/// <summary>
		/// Starts the settings window on the AO database whose path is the first argument.
		/// </summary>
		[STAThread]
		private static void Main(string[] args)
		{
			mdlGProc.g_strConnectString = args.Length > 0 ? args[0] : "";
			mdlGProc.gs_AppName = "Practice Manager";
			Application.EnableVisualStyles();
			Application.Run(new frmSettings());
		}
	}
}
