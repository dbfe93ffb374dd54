// Stand-in for Infragistics.Win.UltraWinToolbars (see Win.cs): a manager that shows its toolbars
// as ToolStrips in its container and raises ToolClick when a button tool is clicked.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Infragistics also has Floating, which this stub does not have.
	/// </summary>
	public enum DockedPosition { Top, Bottom, Left, Right }

	public class SharedProps
	{
		private readonly ToolStripItem item;

		internal SharedProps(ToolStripItem item) { this.item = item; }

		public bool Enabled { get { return item.Enabled; } set { item.Enabled = value; } }
		public string Caption { get { return item.Text; } set { item.Text = value; } }
	}

	public abstract class ToolBase : Shared.KeyedSubObjectBase
	{
		internal readonly ToolStripItem Item;

		protected ToolBase(string key, ToolStripItem item)
		{
			Key = key;
			Item = item;
			item.Name = key;
			SharedProps = new SharedProps(item);
		}

		public SharedProps SharedProps { get; }
	}

	public class ButtonTool : ToolBase
	{
		public ButtonTool(string key) : base(key, new ToolStripButton()) { }
	}

	public class StateButtonTool : ToolBase
	{
		public StateButtonTool(string key) : base(key, new ToolStripButton { CheckOnClick = true }) { }

		public bool Checked { get { return ((ToolStripButton) Item).Checked; } set { ((ToolStripButton) Item).Checked = value; } }
	}

	public class TextBoxTool : ToolBase
	{
		protected TextBoxTool(string key, ToolStripItem item) : base(key, item) { }
		public TextBoxTool(string key) : base(key, new ToolStripTextBox()) { }

		public string Text { get { return Item.Text; } set { Item.Text = value; } }
	}

	public class ComboBoxTool : TextBoxTool
	{
		public ComboBoxTool(string key) : base(key, new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList })
		{
			ValueList.ValueListItems.Owner = ((ToolStripComboBox) Item).ComboBox;
		}

		public ValueList ValueList { get; } = new ValueList();
	}

	public class ToolsCollection : KeyedCollection<string, ToolBase>
	{
		internal Action<ToolBase> Added = delegate { };

		protected override string GetKeyForItem(ToolBase tool) => tool.Key;

		protected override void InsertItem(int index, ToolBase tool)
		{
			base.InsertItem(index, tool);
			Added(tool);
		}

		public void AddRange(params ToolBase[] tools)
		{
			foreach (ToolBase tool in tools) Add(tool);
		}
	}

	public class UltraToolbar : Shared.KeyedSubObjectBase
	{
		internal readonly ToolStrip Strip = new ToolStrip();

		public UltraToolbar(string key)
		{
			Key = key;
			Strip.Name = key;
			Tools.Added = tool => Strip.Items.Add(tool.Item);
		}

		public ToolsCollection Tools { get; } = new ToolsCollection();

		public DockedPosition DockedPosition {
			get { return (DockedPosition) Array.IndexOf(Docks, Strip.Dock); }
			set { Strip.Dock = Docks[(int) value]; }
		}

		private static readonly DockStyle[] Docks = { DockStyle.Top, DockStyle.Bottom, DockStyle.Left, DockStyle.Right };
	}

	public class ToolbarsCollection : Collection<UltraToolbar>
	{
		private readonly UltraToolbarsManager manager;

		internal ToolbarsCollection(UltraToolbarsManager manager) { this.manager = manager; }

		protected override void InsertItem(int index, UltraToolbar toolbar)
		{
			base.InsertItem(index, toolbar);
			manager.DockWithinContainer.Controls.Add(toolbar.Strip);
		}
	}

	public class ToolbarSettings
	{
		/// <summary>
		/// The value is stored but does not change how any caption is shown, unlike Infragistics,
		/// where it places the captions.
		/// </summary>
		public TextPlacement CaptionPlacement { get; set; }
	}

	public class ToolClickEventArgs : EventArgs
	{
		public ToolClickEventArgs(ToolBase tool) { Tool = tool; }
		public ToolBase Tool { get; }
	}

	public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);

	public class UltraToolbarsManager : Component
	{
		public UltraToolbarsManager()
		{
			Toolbars = new ToolbarsCollection(this);
			Tools.Added = tool => {
				if (tool.Item is ToolStripButton) tool.Item.Click += (sender, e) => ToolClick?.Invoke(this, new ToolClickEventArgs(tool));
			};
		}

		public event ToolClickEventHandler ToolClick;

		public Control DockWithinContainer { get; set; }
		public ToolbarSettings ToolbarSettings { get; } = new ToolbarSettings();
		public ToolbarsCollection Toolbars { get; }
		public ToolsCollection Tools { get; } = new ToolsCollection();
	}
}
