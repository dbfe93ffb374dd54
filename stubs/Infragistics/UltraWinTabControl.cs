// Stand-in for Infragistics.Win.UltraWinTabControl and UltraWinTree (see Win.cs): a tab control
// with keyed tabs that raises SelectedTabChanged, and a tree with keyed nodes.
using System;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
	public class UltraTabPageControl : TabPage
	{
		public UltraTab Tab { get; internal set; }
	}

	public class UltraTab : Shared.KeyedSubObjectBase
	{
		internal UltraTab(string key, string text)
		{
			Key = key;
			TabPage = new UltraTabPageControl { Name = key, Text = text, Tab = this };
		}

		public UltraTabPageControl TabPage { get; }
	}

	public class UltraTabsCollection
	{
		private readonly TabControl owner;

		internal UltraTabsCollection(TabControl owner) { this.owner = owner; }

		public UltraTab this[int index] => ((UltraTabPageControl) owner.TabPages[index]).Tab;
		public UltraTab this[string key] => ((UltraTabPageControl) owner.TabPages[key]).Tab;
		public int Count => owner.TabPages.Count;

		public UltraTab Add(string key, string text)
		{
			UltraTab tab = new UltraTab(key, text);
			owner.TabPages.Add(tab.TabPage);
			return tab;
		}
	}

	public class SelectedTabChangedEventArgs : EventArgs
	{
		public SelectedTabChangedEventArgs(UltraTab tab) { Tab = tab; }
		public UltraTab Tab { get; }
	}

	public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);

	public class UltraTabControl : TabControl
	{
		public UltraTabControl() { Tabs = new UltraTabsCollection(this); }

		public event SelectedTabChangedEventHandler SelectedTabChanged;

		public UltraTabsCollection Tabs { get; }

		public new UltraTab SelectedTab {
			get { return (base.SelectedTab as UltraTabPageControl)?.Tab; }
			set { base.SelectedTab = value.TabPage; }
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);
			SelectedTabChanged?.Invoke(this, new SelectedTabChangedEventArgs(SelectedTab));
		}
	}
}

namespace Infragistics.Win.UltraWinTree
{
	public class UltraTreeNode : TreeNode
	{
		public UltraTreeNode(string key, string text) : base(text) { Name = key; }

		public string Key => Name;

		public bool Selected {
			get { return IsSelected; }
			// Setting Selected to false does nothing in this stub, while in Infragistics it clears
			// the node's selection.
			set { if (value) TreeView.SelectedNode = this; }
		}
	}

	public class TreeNodesCollection
	{
		private readonly TreeNodeCollection nodes;

		internal TreeNodesCollection(TreeNodeCollection nodes) { this.nodes = nodes; }

		public UltraTreeNode this[string key] => (UltraTreeNode) nodes[key];

		public UltraTreeNode Add(string key, string text)
		{
			UltraTreeNode node = new UltraTreeNode(key, text);
			nodes.Add(node);
			return node;
		}
	}

	// The active node and the selected node are one here, as the tree shows a single selection.
	public class UltraTree : TreeView
	{
		public UltraTree() { HideSelection = false; }

		public new TreeNodesCollection Nodes => new TreeNodesCollection(base.Nodes);

		public UltraTreeNode ActiveNode {
			get { return SelectedNode as UltraTreeNode; }
			set { SelectedNode = value; }
		}
	}
}
