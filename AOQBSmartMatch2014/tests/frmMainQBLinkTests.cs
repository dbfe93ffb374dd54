/*
 * Xunit tests that drive the Smart Match form through its toolbar, tabs, grids and check boxes.
 * The constructor resets what the form saved on earlier closings, points QuickBooks at a sample
 * company file and rebuilds a SQLite database from a script. Each test then opens the form as Main
 * does, reaches its private controls by reflection, and pumps messages after each action so the
 * handlers run before the asserts. The database file, the environment variable and the form's
 * static DefInstance are shared by every test, which is why parallel runs are turned off.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using BQInstrument2014;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinToolbars;
using Mono.Data.Sqlite;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AOQBSmartMatch2014.Tests
{
	public class frmMainQBLinkTests
	{
		/// <summary>
		/// One fixed file is used by every test; the constructor deletes and rebuilds it, and Open
		/// passes its path to the form.
		/// </summary>
		private readonly string strDatabase = Path.Combine(Path.GetTempPath(), "smartmatch-tests.db");

		public frmMainQBLinkTests()
		{
			mdlGeneralModule.gp_DeleteKeys("AO2014", "frmMainQBLink");
			string strStubs = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs");
			Environment.SetEnvironmentVariable("QB_COMPANY_FILE", Path.Combine(strStubs, "QBFC5Lib/sample-company.xml"));
			// The old file is deleted first so the script runs on an empty database; a test that
			// adds to the database does so after this.
			File.Delete(strDatabase);
			using (SqliteConnection cn = new SqliteConnection("Data Source=" + strDatabase)) {
				cn.Open();
				new SqliteCommand(File.ReadAllText(Path.Combine(strStubs, "sample-db.sql")), cn).ExecuteNonQuery();
			}
		}

		// As Main does, with Show in place of Application.Run.
		private frmMainQBLink Open()
		{
			mdlDecl.Global.Database = strDatabase;
			// Because of &&, funConnectBQ is not tried when funConnectQB fails, and the test stops
			// here.
			Assert.True(clsLink.funConnectQB() && clsLink.funConnectBQ());
			frmMainQBLink form = frmMainQBLink.DefInstance;
			form.Show();
			// Lets the form's load handlers run before the caller reads any control.
			Application.DoEvents();
			return form;
		}

		private static T Field<T>(frmMainQBLink form, string name)
		{
			// A field name that does not exist gives a NullReferenceException, and a field of
			// another type gives an InvalidCastException.
			return (T) typeof(frmMainQBLink).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
		}

		private static void Click(frmMainQBLink form, string strTool)
		{
			// Only ToolStrips placed directly on the form are searched, and a strip without an
			// item of that key gives a NullReferenceException.
			foreach (Control control in form.Controls) {
				if (control is ToolStrip strip) {
					strip.Items[strTool].PerformClick();
				}
			}
			Application.DoEvents();
		}

		private static void ShowTab(frmMainQBLink form, string strKey)
		{
			UltraTabControl tabs = Field<UltraTabControl>(form, "tcLinkUnLink");
			tabs.SelectedTab = tabs.Tabs[strKey];
			Application.DoEvents();
		}

		private static string[] Names(UltraGrid grid)
		{
			string[] names = new string[grid.Rows.Count];
			for (int i = 0; i < names.Length; i++) {
				// Rows follow the grid's view, so a row filter changes both the count and the
				// names returned.
				names[i] = grid.Rows[i].Cells["Name"].Value.ToString();
			}
			return names;
		}

		[Fact]
		public void OpeningShowsTheCompanyFileAndTheDatabase()
		{
			frmMainQBLink form = Open();
			Assert.EndsWith("sample-company.xml", Field<Control>(form, "ulblQBFile").Text);
			Assert.Equal(strDatabase, Field<Control>(form, "ulblBQFile").Text);
			Assert.Equal("Practice Manager <---> QuickBooks  Smart Match", form.Text);
			form.Close();
		}

		[Fact]
		public void RefreshLinkAndUnLinkMoveAPairBetweenTheGrids()
		{
			frmMainQBLink form = Open();
			UltraGrid grdLinked = Field<UltraGrid>(form, "grdLinked");
			UltraGrid grdAO = Field<UltraGrid>(form, "grdBQUnLinked");
			UltraGrid grdQB = Field<UltraGrid>(form, "grdQuickBooksUnLinked");
			Click(form, "kRefresh");
			Assert.Empty(Names(grdLinked));
			Assert.Equal(new[] { "Ann Baker", "Carl Diaz", "Eve Fox" }, Names(grdAO));
			Assert.Equal(new[] { "Ann Baker", "Gina Hall", "Ivan Jones" }, Names(grdQB));

			// kLink is enabled only while the UnLink tab is shown, as TheTabsEnableLinkOrUnLink
			// checks.
			ShowTab(form, "UnLink");
			grdAO.Rows[0].Activate();
			grdQB.Rows[0].Activate();
			Click(form, "kLink");
			// The linked grid is read only after a refresh here, while the UnLink step below
			// asserts with no refresh.
			Click(form, "kRefresh");
			Assert.Equal(new[] { "Ann Baker" }, Names(grdLinked));
			Assert.Equal("Ann Baker", grdLinked.Rows[0].Cells["QuickBooks Name"].Value);
			Assert.Equal(new[] { "Carl Diaz", "Eve Fox" }, Names(grdAO));
			Assert.Equal(new[] { "Gina Hall", "Ivan Jones" }, Names(grdQB));

			ShowTab(form, "Link");
			grdLinked.Rows[0].Activate();
			Click(form, "kUnLink");
			Assert.Empty(Names(grdLinked));
			// Unlinking returns the pair, so each unmatched grid is back to three rows.
			Assert.Equal(3, grdAO.Rows.Count);
			Assert.Equal(3, grdQB.Rows.Count);
			form.Close();
		}

		[Fact]
		public void LinkingWithNoQuickBooksRowSelectedTellsTheUserAndLinksNothing()
		{
			frmMainQBLink form = Open();
			Click(form, "kRefresh");
			ShowTab(form, "UnLink");
			Field<UltraGrid>(form, "grdBQUnLinked").Rows[0].Activate();
			bool blnTold = false;
			// Click does not return while another window is open. The timer ticks inside that
			// window's message loop and closes any open form other than the main one, and that
			// lets Click return.
			Timer timer = new Timer { Interval = 300 };
			timer.Tick += (sender, e) => {
				foreach (Form open in Application.OpenForms) {
					if (open != form) {
						blnTold = true;
						open.Close();
						timer.Stop();
						return;
					}
				}
			};
			timer.Start();
			Click(form, "kLink");
			timer.Stop();
			// If no other window opened, Click returned by itself and blnTold is still false.
			Assert.True(blnTold);
			Assert.Equal(0, Field<UltraGrid>(form, "grdLinked").Rows.Count);
			Assert.Equal(3, Field<UltraGrid>(form, "grdBQUnLinked").Rows.Count);
			form.Close();
		}

		[Fact]
		public void TheTabsEnableLinkOrUnLink()
		{
			frmMainQBLink form = Open();
			ToolsCollection tools = Field<UltraToolbarsManager>(form, "TB").Tools;
			ShowTab(form, "UnLink");
			Assert.True(tools["kLink"].SharedProps.Enabled);
			Assert.False(tools["kUnLink"].SharedProps.Enabled);
			ShowTab(form, "Link");
			Assert.False(tools["kLink"].SharedProps.Enabled);
			Assert.True(tools["kUnLink"].SharedProps.Enabled);
			form.Close();
		}

		[Fact]
		public void TheActiveOnlyBoxFiltersItsGridAndComesBackOnTheNextRefresh()
		{
			frmMainQBLink form = Open();
			ShowTab(form, "UnLink");
			Click(form, "kRefresh");
			CheckBox chk = Field<CheckBox>(form, "chkAOUMActive");
			// Setting Checked raises CheckedChanged with event args while the form is no longer
			// loading, so the choice is also stored for the module. The filter keeps the two
			// active records, and the QuickBooks grid keeps all three.
			chk.Checked = true;
			Assert.Equal(new[] { "Ann Baker", "Carl Diaz" }, Names(Field<UltraGrid>(form, "grdBQUnLinked")));
			Assert.Equal(3, Field<UltraGrid>(form, "grdQuickBooksUnLinked").Rows.Count);
			form.Close();

			form = Open();
			ShowTab(form, "UnLink");
			Click(form, "kRefresh");
			// The stored choice is applied again on refresh after the window is reopened, and the
			// box that was never changed stays clear.
			Assert.True(Field<CheckBox>(form, "chkAOUMActive").Checked);
			Assert.False(Field<CheckBox>(form, "chkQBUMActive").Checked);
			Assert.Equal(2, Field<UltraGrid>(form, "grdBQUnLinked").Rows.Count);
			// The stored text "yes" is not read as true or false, so the next refresh throws.
			// kRefresh must still be enabled after that failure.
			clsProcs.subSetDbValue("Employees", "chkQBUMActive_ACTIVE", "", "yes");
			Assert.Throws<FormatException>(() => Click(form, "kRefresh"));
			Assert.True(Field<UltraToolbarsManager>(form, "TB").Tools["kRefresh"].SharedProps.Enabled);
			form.Close();
		}

		[Fact]
		public void ADatabaseWhereTheLinkTableCannotBeCreatedClosesTheWindow()
		{
			using (SqliteConnection cn = new SqliteConnection("Data Source=" + strDatabase)) {
				cn.Open();
				// SQLite keeps tables and indexes in one namespace, so an index named QBLinks
				// stops a table of that name from being created.
				new SqliteCommand("CREATE INDEX QBLinks ON Employees (Name)", cn).ExecuteNonQuery();
			}
			frmMainQBLink form = Open();
			// Open still returns, but the form it returns is already disposed.
			Assert.True(form.IsDisposed);
		}

		[Fact]
		public void ClosingSavesBoundsDockedPositionAndAutoFitAndTheNextOpeningRestoresThem()
		{
			frmMainQBLink form = Open();
			UltraToolbarsManager tb = Field<UltraToolbarsManager>(form, "TB");
			form.SetBounds(30, 20, 640, 480);
			tb.Toolbars[0].DockedPosition = DockedPosition.Bottom;
			// kAutoFit opens checked, so one click turns it off and sets the grids to no auto-fit.
			Click(form, "kAutoFit");
			Assert.False(((StateButtonTool) tb.Tools["kAutoFit"]).Checked);
			Assert.Equal(AutoFitStyle.None, Field<UltraGrid>(form, "grdLinked").DisplayLayout.AutoFitStyle);
			form.Close();

			form = Open();
			tb = Field<UltraToolbarsManager>(form, "TB");
			// The bounds, the docked position and the auto-fit state saved on closing are all
			// applied again on the next opening.
			Assert.Equal(new System.Drawing.Rectangle(30, 20, 640, 480), form.Bounds);
			Assert.Equal(DockedPosition.Bottom, tb.Toolbars[0].DockedPosition);
			Assert.False(((StateButtonTool) tb.Tools["kAutoFit"]).Checked);
			Assert.Equal(AutoFitStyle.None, Field<UltraGrid>(form, "grdLinked").DisplayLayout.AutoFitStyle);
			form.Close();
		}
	}
}
