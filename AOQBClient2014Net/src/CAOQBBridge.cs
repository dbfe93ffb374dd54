using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using QBFC5Lib;

namespace AOQBClient2014
{
	/// <summary>
	/// The programs' bridge to QuickBooks: one connection and session through QBFC's session
	/// manager, the company's host facts, and its lists as tables.
	/// </summary>
	public class CAOQBBridge
	{
		private bool m_blnConnected;
		private bool m_blnSessionBegun;

		public bool UseBQSTable { get; set; }
		public string ConnectString { get; set; }
		public string SetAppName { get; set; }
		public bool IsQBSingleMode { get; set; }
		public bool IsSilentMode { get; set; }
		public bool UsePreferencesBQ { get; set; }

		public QBSessionManager SessionManager { get; private set; }
		// The company file QuickBooks has open.
		public string QBDB { get; private set; }
		public int QBHostVer { get; private set; }
		public string QBCountry2008 { get; private set; }

		/// <summary>
		/// True opens a connection and a session (once) and reads the company file and the host's
		/// version and country; false ends them. Returns false, saying why unless IsSilentMode, when
		/// QuickBooks can't be reached.
		/// </summary>
		public bool ConnectToQB(bool blnConnect)
		{
			if (!blnConnect) {
				if (m_blnSessionBegun) {
					SessionManager.EndSession();
				}
				if (m_blnConnected) {
					SessionManager.CloseConnection();
				}
				m_blnSessionBegun = false;
				m_blnConnected = false;
				return true;
			}
			if (m_blnSessionBegun) {
				return true;
			}
			try {
				SessionManager = SessionManager ?? new QBSessionManager();
				SessionManager.OpenConnection2("", SetAppName, ENConnectionType.ctLocalQBD);
				m_blnConnected = true;
				SessionManager.BeginSession("", IsQBSingleMode ? ENOpenMode.omSingleUser : ENOpenMode.omDontCare);
				m_blnSessionBegun = true;
				QBDB = SessionManager.GetCurrentCompanyFileName();
				DataRow host = GetQBList("Host").Rows[0];
				QBHostVer = Convert.ToInt32(host["MajorVersion"]);
				QBCountry2008 = Convert.ToString(host["Country"]);
				return true;
			} catch (Exception ex) {
				ConnectToQB(false);
				if (!IsSilentMode) {
					MessageBox.Show("QuickBooks could not be reached: " + ex.Message, SetAppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				return false;
			}
		}

		/// <summary>
		/// Sends strListName's query (Item, Class, Vendor, Customer, ...) and returns one row for each
		/// XxxRet element, a column for each of its fields; a reference field gives its FullName.
		/// </summary>
		public DataTable GetQBList(string strListName)
		{
			string strRequest = "<?xml version=\"1.0\"?><?qbxml version=\"5.0\"?><QBXML><QBXMLMsgsRq onError=\"stopOnError\"><" + strListName + "QueryRq/></QBXMLMsgsRq></QBXML>";
			XDocument response = XDocument.Parse(SessionManager.DoRequestsFromXMLString(strRequest).ToXMLString());
			XElement[] records = response.Descendants(strListName + "QueryRs").Elements().ToArray();
			DataTable table = new DataTable(strListName);
			foreach (string strField in records.SelectMany(r => r.Elements()).Select(f => f.Name.LocalName).Distinct()) {
				table.Columns.Add(strField);
			}
			foreach (XElement record in records) {
				DataRow row = table.NewRow();
				foreach (XElement field in record.Elements()) {
					row[field.Name.LocalName] = field.HasElements ? (string) field.Element("FullName") ?? field.Value : field.Value;
				}
				table.Rows.Add(row);
			}
			return table;
		}
	}
}
