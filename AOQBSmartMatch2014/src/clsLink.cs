/*
 * Opens and closes the two connections SmartMatch needs: QuickBooks through a new CAOQBBridge kept
 * in QBVars.QB, and the AO database through mdlGProc's shared connection.
 */
using AOQBClient2014;
using AOQBClient2014Net;

namespace AOQBSmartMatch2014
{
	/// <summary>
	/// Connects and disconnects QuickBooks, through the bridge, and the AO database, through mdlGProc's connection.
	/// </summary>
	internal static class clsLink
	{
		public static bool funConnectQB()
		{
			QBVars.QB = new CAOQBBridge { SetAppName = mdlMain.gs_AppName, ConnectString = mdlDecl.Global.Database };
			return QBVars.QB.ConnectToQB(true);
		}

		public static bool funConnectBQ()
		{
			try {
				// gp_cnGlobal keeps a connection that is already open, so a new path only takes
				// effect after funDisConnectBQ.
				mdlGProc.g_strConnectString = mdlDecl.Global.Database;
				mdlGProc.gp_cnGlobal(true);
				return true;
			} catch (System.Exception ex) {
				BQInstrument2014.mdlGeneralModule.gp_ExceptionHandler(ref ex);
				return false;
			}
		}

		public static bool funDisConnectQB()
		{
			// QBVars.QB must have been set by funConnectQB first.
			return QBVars.QB.ConnectToQB(false);
		}

		public static bool funDisConnectBQ()
		{
			mdlGProc.gp_cnGlobal(false);
			return true;
		}
	}

	internal static class QBVars
	{
		public static CAOQBBridge QB;
	}
}
