/*
 * Reads and writes single settings in QBSettings, keyed by module, setting and user. The table
 * must already exist, which funCreateTables ensures.
 */
using Mono.Data.Sqlite;
using AOQBClient2014Net;

namespace AOQBSmartMatch2014
{
	/// <summary>
	/// A module's settings, kept in the AO database's QBSettings table.
	/// </summary>
	internal static class clsProcs
	{
		public static string funGetDbValue(string strModule, string strSetting, string strUserID, string strDefault)
		{
			SqliteCommand cmd = new SqliteCommand("SELECT Value FROM QBSettings WHERE Module = @Module AND Setting = @Setting AND UserID = @UserID", mdlGProc.cnGlobal);
			cmd.Parameters.AddWithValue("@Module", strModule);
			cmd.Parameters.AddWithValue("@Setting", strSetting);
			cmd.Parameters.AddWithValue("@UserID", strUserID);
			object value = cmd.ExecuteScalar();
			// A missing row and a stored NULL both return strDefault.
			return value == null || value is System.DBNull ? strDefault : value.ToString();
		}

		public static void subSetDbValue(string strModule, string strSetting, string strUserID, string strValue)
		{
			// OR REPLACE overwrites any value already stored under the same module, setting and
			// user.
			SqliteCommand cmd = new SqliteCommand("INSERT OR REPLACE INTO QBSettings (Module, Setting, UserID, Value) VALUES (@Module, @Setting, @UserID, @Value)", mdlGProc.cnGlobal);
			cmd.Parameters.AddWithValue("@Module", strModule);
			cmd.Parameters.AddWithValue("@Setting", strSetting);
			cmd.Parameters.AddWithValue("@UserID", strUserID);
			cmd.Parameters.AddWithValue("@Value", strValue);
			cmd.ExecuteNonQuery();
		}
	}
}
