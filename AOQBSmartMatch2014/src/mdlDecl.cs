using System;
using System.Collections.Generic;
using System.Data;

namespace AOQBSmartMatch2014
{
	internal static class mdlDecl
	{
		public enum DataModule { Activity, Expense, Employee, Client, Vendor, Project, TimeEntry, Invoice, Payment }

		public static class Global
		{
			// The path of the AO database.
			public static string Database;
		}

		/// <summary>
		/// A table for each module, all with the given columns; Active is a yes/no column.
		/// </summary>
		public class ModuleTables
		{
			private readonly Dictionary<DataModule, DataTable> m_dicTables = new Dictionary<DataModule, DataTable>();

			public ModuleTables(params string[] strColumns)
			{
				foreach (DataModule dmModule in Enum.GetValues(typeof(DataModule))) {
					DataTable dtTable = new DataTable(dmModule.ToString());
					foreach (string strColumn in strColumns) {
						dtTable.Columns.Add(strColumn, strColumn == "Active" ? typeof(bool) : typeof(string));
					}
					m_dicTables.Add(dmModule, dtTable);
				}
			}

			public DataTable this[DataModule dmModule] => m_dicTables[dmModule];
			public DataTable Employee => this[DataModule.Employee];
		}

		// The matched pairs, the AO records with no pair and the QuickBooks records with no pair.
		public static readonly ModuleTables LinkedTables = new ModuleTables("ID", "Name", "ListID", "QuickBooks Name", "Active");
		public static readonly ModuleTables AOTables = new ModuleTables("ID", "Name", "Active");
		public static readonly ModuleTables QBTables = new ModuleTables("ListID", "Name", "Active");
	}
}
