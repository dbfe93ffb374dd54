/*
 * Sets up a fresh AO database from the stub script and points QuickBooks at the stub company file,
 * then opens frmSettings and reads its private fields by reflection to check what it shows, what
 * it saves on closing and when a change counts as a user's edit. Parallel runs are turned off
 * because every test shares mdlGProc's static fields, the same temporary database file and the
 * same registry keys.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using BQInstrument2014;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTree;
using Mono.Data.Sqlite;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AOQBClient2014Net.Tests
{
	public class frmSettingsTests
	{
		public frmSettingsTests()
		{
			// Clears the saved window settings, so that each test opens the form at its default
			// position rather than at the bounds a previous test left behind.
			mdlGeneralModule.gp_DeleteKeys("AOQB2014", "frmSettings");
			string strDatabase = Path.Combine(Path.GetTempPath(), "settings-tests.db");
			File.Delete(strDatabase);
			string strStubs = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs");
			Environment.SetEnvironmentVariable("QB_COMPANY_FILE", Path.Combine(strStubs, "QBFC5Lib/sample-company.xml"));
			string strScript = Path.Combine(strStubs, "sample-db.sql");
			using (SqliteConnection cn = new SqliteConnection("Data Source=" + strDatabase)) {
				cn.Open();
				// The whole script runs as one command on a new file, because the File.Delete
				// above removed the previous run's database.
				new SqliteCommand(File.ReadAllText(strScript), cn).ExecuteNonQuery();
			}
			// As Main does.
			mdlGProc.g_strConnectString = strDatabase;
			mdlGProc.gs_AppName = "Practice Manager";
		}

		private static frmSettings Open()
		{
			frmSettings form = new frmSettings();
			// DoEvents lets the form's loading handlers run before the test reads the form's
			// fields.
			form.Show();
			Application.DoEvents();
			return form;
		}

		private static T Field<T>(object form, string name)
		{
			// The name must match a private instance field exactly, such as the designer's backing
			// fields _grdItems and _cmbPAProject.
			return (T) form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
		}

		[Fact]
		public void OpensOnTheSampleWithTheCompanysLists()
		{
			frmSettings form = Open();
			Assert.Equal("Practice Manager - QuickBooks Integration Settings", form.Text);
			Assert.EndsWith("sample-company.xml", Field<TextBox>(form, "txtQBDB").Text);
			UltraTree tree = Field<UltraTree>(form, "tvMain");
			Assert.Equal("Send", tree.ActiveNode.Key);
			Assert.True(tree.Nodes["Send"].Selected);
			UltraGrid grid = Field<UltraGrid>(form, "grdInvItems");
			Assert.Equal(4, grid.Rows.Count);
			Assert.Equal("Design", grid.Rows[0].Cells["Name"].Value);
			Assert.Equal(0, grid.ActiveRow.Index);
			Assert.True(grid.Rows[0].Selected);
			Assert.Single(grid.Selected.Rows);
			Assert.False(Field<UltraGrid>(form, "_grdItems").Columns["ListID"].Visible);
			form.Close();
			// Closing the form must also close the shared AO database connection.
			Assert.Equal(System.Data.ConnectionState.Closed, mdlGProc.cnGlobal.State);
		}

		[Fact]
		public void ClosingSavesTheBoundsAndTheNextOpeningRestoresThem()
		{
			frmSettings form = Open();
			form.SetBounds(40, 30, 700, 500);
			form.Close();
			// Bounds of 40, 30, 700 by 500 should be stored as the strings "40" and "30", and
			// State "0" for a normal window.
			Assert.Equal("40", mdlGeneralModule.gf_GetRegSetting("AOQB2014", "frmSettings", "Left", ""));
			Assert.Equal("30", mdlGeneralModule.gf_GetRegSetting("AOQB2014", "frmSettings", "Top", ""));
			Assert.Equal("0", mdlGeneralModule.gf_GetRegSetting("AOQB2014", "frmSettings", "State", ""));
			form = Open();
			Assert.Equal(new Rectangle(40, 30, 700, 500), form.Bounds);
			form.Close();
		}

		[Fact]
		public void AComboCloseUpIsAnEditAfterLoadingAndNotDuringIt()
		{
			frmSettings form = Open();
			UltraCombo combo = Field<UltraCombo>(form, "_cmbPAProject");
			MethodInfo closeUp = typeof(ComboBox).GetMethod("OnDropDownClosed", BindingFlags.NonPublic | BindingFlags.Instance);
			Assert.False(Field<bool>(form, "fb_DataHasChanged"));
			// With blnIsLoading true, a close-up must leave fb_DataHasChanged false; once it is
			// false again, the same close-up marks the data as changed.
			form.GetType().GetField("blnIsLoading", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, true);
			closeUp.Invoke(combo, new object[] { EventArgs.Empty });
			Assert.False(Field<bool>(form, "fb_DataHasChanged"));
			form.GetType().GetField("blnIsLoading", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, false);
			closeUp.Invoke(combo, new object[] { EventArgs.Empty });
			Assert.True(Field<bool>(form, "fb_DataHasChanged"));
			form.Close();
		}
	}
}
