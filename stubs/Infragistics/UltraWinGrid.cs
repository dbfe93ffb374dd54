// Stand-in for Infragistics.Win.UltraWinGrid (see Win.cs): a grid on DataGridView and a combo on
// ComboBox, each showing its DataSource and raising InitializeLayout when bound.
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
	/// <summary>
	/// Infragistics also has ExtendLastColumn, which this stub does not have.
	/// </summary>
	public enum AutoFitStyle { None, ResizeAllColumns }

	public class UltraGridColumn
	{
		private readonly UltraGridLayout layout;
		private bool hidden;

		internal UltraGridColumn(UltraGridLayout layout, string key) { this.layout = layout; Key = key; }

		public string Key { get; }
		public bool Hidden { get { return hidden; } set { hidden = value; layout.Changed(); } }
	}

	public class UltraGridBand
	{
		internal readonly List<UltraGridColumn> columns = new List<UltraGridColumn>();

		public UltraGridBand Columns => this;
		/// <summary>
		/// A key that is not a column gives null in this stub, unlike Infragistics, which throws.
		/// </summary>
		public UltraGridColumn this[string key] => columns.Find(c => c.Key == key);
	}

	public class UltraGridLayout
	{
		private AutoFitStyle autoFitStyle;
		internal Action Changed = delegate { };

		public List<UltraGridBand> Bands { get; } = new List<UltraGridBand> { new UltraGridBand() };
		public AutoFitStyle AutoFitStyle { get { return autoFitStyle; } set { autoFitStyle = value; Changed(); } }

		internal void Bind(DataView view)
		{
			Bands[0].columns.Clear();
			if (view != null) {
				foreach (DataColumn column in view.Table.Columns) {
					Bands[0].columns.Add(new UltraGridColumn(this, column.ColumnName));
				}
			}
		}

		internal static DataView ViewOf(object source)
		{
			return source as DataView ?? (source as DataTable)?.DefaultView;
		}
	}

	public class InitializeLayoutEventArgs : EventArgs
	{
		public InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; }
		public UltraGridLayout Layout { get; }
	}

	public delegate void InitializeLayoutEventHandler(object sender, InitializeLayoutEventArgs e);

	public class AfterSelectChangeEventArgs : EventArgs { }

	public delegate void AfterSelectChangeEventHandler(object sender, AfterSelectChangeEventArgs e);

	public class UltraGridCell
	{
		internal UltraGridCell(object value) { Value = value; }
		/// <summary>
		/// Value here is a read-only copy taken when the cell is made, and a new cell is made on
		/// each lookup. In Infragistics, setting a cell's Value writes the new value to the row.
		/// </summary>
		public object Value { get; }
	}

	public class CellsCollection
	{
		private readonly DataRowView row;

		internal CellsCollection(DataRowView row) { this.row = row; }

		public UltraGridCell this[string key] => new UltraGridCell(row[key]);
	}

	public class UltraGridRow
	{
		private readonly UltraGrid grid;

		internal UltraGridRow(UltraGrid grid, int index) { this.grid = grid; Index = index; }

		public int Index { get; }
		internal DataRowView ListObject => grid.View[Index];
		public CellsCollection Cells => new CellsCollection(ListObject);

		public bool Selected {
			get { return grid.Selected.Rows.Contains(this); }
			set {
				grid.Selected.Rows.Remove(this);
				if (value) grid.Selected.Rows.Add(this);
				grid.SelectionToView();
			}
		}

		public void Activate() { grid.ActiveRow = this; }

		public override bool Equals(object obj) => obj is UltraGridRow row && row.grid == grid && row.Index == Index;
		public override int GetHashCode() => Index;
	}

	public class RowsCollection
	{
		private readonly UltraGrid grid;

		internal RowsCollection(UltraGrid grid) { this.grid = grid; }

		public int Count => grid.View == null ? 0 : grid.View.Count;
		public UltraGridRow this[int index] {
			get {
				if (index < 0 || index >= Count) throw new ArgumentOutOfRangeException(nameof(index));
				return new UltraGridRow(grid, index);
			}
		}
	}

	public class Selected
	{
		public List<UltraGridRow> Rows { get; } = new List<UltraGridRow>();
	}

	public class UltraGrid : DataGridView
	{
		private UltraGridRow activeRow;
		private bool syncing;

		public UltraGrid()
		{
			ReadOnly = true;
			AllowUserToAddRows = false;
			AllowUserToDeleteRows = false;
			RowHeadersVisible = false;
			SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			DisplayLayout.Changed = ApplyLayout;
		}

		public event InitializeLayoutEventHandler InitializeLayout;
		public event AfterSelectChangeEventHandler AfterSelectChange;

		public UltraGridLayout DisplayLayout { get; } = new UltraGridLayout();
		public new RowsCollection Rows => new RowsCollection(this);
		public Selected Selected { get; } = new Selected();
		internal DataView View => UltraGridLayout.ViewOf(base.DataSource);

		public new object DataSource {
			get { return base.DataSource; }
			set {
				activeRow = null;
				Selected.Rows.Clear();
				base.DataSource = value;
				DisplayLayout.Bind(View);
				InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
				ApplyLayout();
			}
		}

		public UltraGridRow ActiveRow {
			get { return activeRow != null && activeRow.Index < Rows.Count ? activeRow : null; }
			set {
				activeRow = value;
				if (value != null && value.Index < base.Rows.Count && !syncing) {
					syncing = true;
					CurrentCell = base.Rows[value.Index].Cells[FirstDisplayedColumn()];
					syncing = false;
				}
			}
		}

		private int FirstDisplayedColumn()
		{
			foreach (DataGridViewColumn column in Columns) {
				if (column.Visible) return column.Index;
			}
			return 0;
		}

		private void ApplyLayout()
		{
			AutoSizeColumnsMode = DisplayLayout.AutoFitStyle == AutoFitStyle.ResizeAllColumns ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
			foreach (UltraGridColumn column in DisplayLayout.Bands[0].columns) {
				if (Columns.Contains(column.Key)) Columns[column.Key].Visible = !column.Hidden;
			}
		}

		internal void SelectionToView()
		{
			if (syncing) return;
			ShowSelection();
			AfterSelectChange?.Invoke(this, new AfterSelectChangeEventArgs());
		}

		private void ShowSelection()
		{
			syncing = true;
			ClearSelection();
			foreach (UltraGridRow row in Selected.Rows) {
				if (row.Index < base.Rows.Count) base.Rows[row.Index].Selected = true;
			}
			syncing = false;
		}

		protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
		{
			base.OnColumnAdded(e);
			e.Column.Visible = !(DisplayLayout.Bands[0].Columns[e.Column.Name]?.Hidden ?? false);
		}

		protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
		{
			base.OnDataBindingComplete(e);
			ShowSelection();
		}

		protected override void OnCurrentCellChanged(EventArgs e)
		{
			base.OnCurrentCellChanged(e);
			// DataGridView also makes a first row current by itself when shown: only a user's choice counts.
			if (!syncing && CurrentRow != null && ContainsFocus) activeRow = new UltraGridRow(this, CurrentRow.Index);
		}

		protected override void OnSelectionChanged(EventArgs e)
		{
			base.OnSelectionChanged(e);
			if (syncing) return;
			Selected.Rows.Clear();
			foreach (DataGridViewRow row in SelectedRows) Selected.Rows.Add(new UltraGridRow(this, row.Index));
			// DataGridView also selects a first row by itself when shown: only a user's selection counts.
			if (ContainsFocus) AfterSelectChange?.Invoke(this, new AfterSelectChangeEventArgs());
		}
	}

	public class UltraCombo : ComboBox
	{
		private readonly UltraGridLayout layout = new UltraGridLayout();

		public UltraCombo()
		{
			DropDownStyle = ComboBoxStyle.DropDownList;
		}

		public event InitializeLayoutEventHandler InitializeLayout;
		public event EventHandler AfterCloseUp;

		// The list shows its first column that the layout leaves visible.
		public new object DataSource {
			get { return base.DataSource; }
			set {
				layout.Bind(UltraGridLayout.ViewOf(value));
				InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(layout));
				UltraGridColumn shown = layout.Bands[0].columns.Find(c => !c.Hidden);
				base.DataSource = value;
				if (shown != null) DisplayMember = shown.Key;
			}
		}

		protected override void OnDropDownClosed(EventArgs e)
		{
			base.OnDropDownClosed(e);
			AfterCloseUp?.Invoke(this, e);
		}
	}
}
