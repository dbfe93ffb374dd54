/*
 * Matches AO records with QuickBooks records for one module at a time and shows them in three
 * grids: matched pairs, unmatched AO records and unmatched QuickBooks records. funGetData reads
 * both sides and the saved pairs from QBLinks, then sorts each record into one of the three
 * tables. funLink and funUnLink write or delete one pair and then call funGetData again, so the
 * grids always reflect the table. QBLinks must exist first, which is what funCreateTables ensures.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using AOQBClient2014Net;
using BQInstrument2014;
using Infragistics.Win.UltraWinGrid;

namespace AOQBSmartMatch2014
{
	/// <summary>
	/// Pairs AO records with QuickBooks records, module by module; the pairs are kept in the AO
	/// database's QBLinks table.
	/// </summary>
	internal static class clsBQQBProcs
	{
		// For each module: its AO table, the QuickBooks list, and that list's id and name fields.
		private static readonly Dictionary<mdlDecl.DataModule, string[]> Modules = new Dictionary<mdlDecl.DataModule, string[]> {
			{ mdlDecl.DataModule.Activity, new[] { "Activities", "ItemService", "ListID", "Name" } },
			{ mdlDecl.DataModule.Expense, new[] { "Expenses", "Account", "ListID", "Name" } },
			{ mdlDecl.DataModule.Employee, new[] { "Employees", "Employee", "ListID", "Name" } },
			{ mdlDecl.DataModule.Client, new[] { "Clients", "Customer", "ListID", "Name" } },
			{ mdlDecl.DataModule.Vendor, new[] { "Vendors", "Vendor", "ListID", "Name" } },
			{ mdlDecl.DataModule.Project, new[] { "Projects", "Customer", "ListID", "Name" } },
			{ mdlDecl.DataModule.TimeEntry, new[] { "TimeEntries", "TimeTracking", "TxnID", "Notes" } },
			{ mdlDecl.DataModule.Invoice, new[] { "Invoices", "Invoice", "TxnID", "RefNumber" } },
			{ mdlDecl.DataModule.Payment, new[] { "Payments", "ReceivePayment", "TxnID", "RefNumber" } },
		};

		/// <summary>
		/// Creates the link table and the settings table when missing; false when that fails.
		/// </summary>
		public static bool funCreateTables()
		{
			// IF NOT EXISTS lets this run on every start. The key (Module, AOID) allows at most
			// one QuickBooks record per AO record in each module.
			try {
				new SqliteCommand("CREATE TABLE IF NOT EXISTS QBLinks (Module TEXT NOT NULL, AOID TEXT NOT NULL, QBID TEXT NOT NULL, PRIMARY KEY (Module, AOID)); " +
					"CREATE TABLE IF NOT EXISTS QBSettings (Module TEXT NOT NULL, Setting TEXT NOT NULL, UserID TEXT NOT NULL, Value TEXT, PRIMARY KEY (Module, Setting, UserID))", mdlGProc.cnGlobal).ExecuteNonQuery();
				return true;
			} catch (Exception ex) {
				mdlGeneralModule.gp_ExceptionHandler(ref ex, true);
				return false;
			}
		}

		/// <summary>
		/// Fills the module's three tables, the matched pairs, the AO records with no pair and the
		/// QuickBooks records with no pair, and shows them in the three grids.
		/// </summary>
		public static bool funGetData(mdlDecl.DataModule dmModule, ref UltraGrid grdLinked, ref UltraGrid grdBQ, ref UltraGrid grdQB)
		{
			// Each entry holds the AO table, the QuickBooks list, that list's id field and its
			// name field, in that order. A module missing from Modules throws KeyNotFoundException
			// here.
			string[] strModule = Modules[dmModule];
			DataTable dtAO = new DataTable();
			new SqliteDataAdapter("SELECT ID, Name, Active FROM " + strModule[0] + " ORDER BY Name", mdlGProc.cnGlobal).Fill(dtAO);
			DataTable dtQB = QBVars.QB.GetQBList(strModule[1]);
			// GetQBList adds the ParentRef column only when some customer has a parent. Without
			// that column every row stays visible; with it, a missing ParentRef is DBNull and
			// matches IS NULL.
			if (dmModule == mdlDecl.DataModule.Client || dmModule == mdlDecl.DataModule.Project) {
				// Customers are the clients, and the customers' jobs are the projects.
				dtQB.DefaultView.RowFilter = !dtQB.Columns.Contains("ParentRef") ? "" : dmModule == mdlDecl.DataModule.Client ? "ParentRef IS NULL" : "ParentRef IS NOT NULL";
			}
			Dictionary<string, DataRowView> dicQB = new Dictionary<string, DataRowView>();
			// The dictionary is filled through DefaultView, so it only holds the rows the filter
			// lets through. A pair pointing at a filtered-out or deleted QuickBooks record is
			// therefore shown as unmatched.
			foreach (DataRowView row in dtQB.DefaultView) {
				dicQB[row[strModule[2]].ToString()] = row;
			}
			SqliteCommand cmd = new SqliteCommand("SELECT AOID, QBID FROM QBLinks WHERE Module = @Module", mdlGProc.cnGlobal);
			cmd.Parameters.AddWithValue("@Module", dmModule.ToString());
			Dictionary<string, string> dicLinks = new Dictionary<string, string>();
			using (SqliteDataReader reader = cmd.ExecuteReader()) {
				while (reader.Read()) {
					dicLinks[reader.GetString(0)] = reader.GetString(1);
				}
			}

			// These tables are shared and reused, so they are cleared before refilling. The rows
			// below are added by position: linked (ID, Name, QBID, QB name, Active), AO (ID, Name,
			// Active), QB (ID, Name, Active).
			DataTable dtLinked = mdlDecl.LinkedTables[dmModule];
			DataTable dtBQ = mdlDecl.AOTables[dmModule];
			DataTable dtQBUnLinked = mdlDecl.QBTables[dmModule];
			dtLinked.Clear();
			dtBQ.Clear();
			dtQBUnLinked.Clear();
			foreach (DataRow row in dtAO.Rows) {
				string strID = row["ID"].ToString();
				bool blnActive = Convert.ToInt64(row["Active"]) != 0;
				string strQBID;
				if (dicLinks.TryGetValue(strID, out strQBID) && dicQB.ContainsKey(strQBID)) {
					dtLinked.Rows.Add(strID, row["Name"], strQBID, dicQB[strQBID][strModule[3]], blnActive);
					// Removing the record means each QuickBooks record is paired at most once. For
					// example, if AO records "A" and "B" both link to QB id 7, "A" comes first in
					// Name order and is matched, and "B" finds 7 gone and goes to the unmatched
					// list.
					dicQB.Remove(strQBID);
				} else {
					dtBQ.Rows.Add(strID, row["Name"], blnActive);
				}
			}
			foreach (KeyValuePair<string, DataRowView> qb in dicQB) {
				// QuickBooks marks inactive records with the text "false". A missing IsActive
				// column, or any other value, counts as active.
				bool blnActive = !dtQB.Columns.Contains("IsActive") || qb.Value["IsActive"].ToString() != "false";
				dtQBUnLinked.Rows.Add(qb.Key, qb.Value[strModule[3]], blnActive);
			}
			grdLinked.DataSource = dtLinked;
			grdBQ.DataSource = dtBQ;
			grdQB.DataSource = dtQBUnLinked;
			// Failures are not caught here; they propagate to the caller.
			return true;
		}

		/// <summary>
		/// Pairs the active AO record with the active QuickBooks record.
		/// </summary>
		public static bool funLink(mdlDecl.DataModule dmModule, ref UltraGrid grdLinked, ref UltraGrid grdBQ, ref UltraGrid grdQB)
		{
			// Both unmatched grids need an active row. Without one, the user is told and nothing
			// is written.
			if (grdBQ.ActiveRow == null || grdQB.ActiveRow == null) {
				MessageBox.Show("Select an unmatched " + mdlMain.gs_AppName + " record and an unmatched QuickBooks record to link.", mdlMain.gs_AppName);
				return false;
			}
			// OR REPLACE means linking an AO record that already has a pair replaces the old QBID
			// instead of failing on the key.
			SqliteCommand cmd = new SqliteCommand("INSERT OR REPLACE INTO QBLinks (Module, AOID, QBID) VALUES (@Module, @AOID, @QBID)", mdlGProc.cnGlobal);
			cmd.Parameters.AddWithValue("@Module", dmModule.ToString());
			cmd.Parameters.AddWithValue("@AOID", grdBQ.ActiveRow.Cells["ID"].Value);
			cmd.Parameters.AddWithValue("@QBID", grdQB.ActiveRow.Cells["ListID"].Value);
			cmd.ExecuteNonQuery();
			// The refill moves both records from the unmatched grids into grdLinked.
			return funGetData(dmModule, ref grdLinked, ref grdBQ, ref grdQB);
		}

		/// <summary>
		/// Undoes the active matched pair.
		/// </summary>
		public static bool funUnLink(mdlDecl.DataModule dmModule, ref UltraGrid grdLinked, ref UltraGrid grdBQ, ref UltraGrid grdQB)
		{
			if (grdLinked.ActiveRow == null) {
				MessageBox.Show("Select a matched pair to unlink.", mdlMain.gs_AppName);
				return false;
			}
			// Deleting by AOID alone is enough, since the key allows one pair per AO record. The
			// refill returns both records to the unmatched grids, as long as they still exist on
			// their sides.
			SqliteCommand cmd = new SqliteCommand("DELETE FROM QBLinks WHERE Module = @Module AND AOID = @AOID", mdlGProc.cnGlobal);
			cmd.Parameters.AddWithValue("@Module", dmModule.ToString());
			cmd.Parameters.AddWithValue("@AOID", grdLinked.ActiveRow.Cells["ID"].Value);
			cmd.ExecuteNonQuery();
			return funGetData(dmModule, ref grdLinked, ref grdBQ, ref grdQB);
		}
	}
}
