// Stand-in for the Infragistics WinForms controls, which no registry serves: the shared types the
// project's code calls, on System.Windows.Forms. UltraWinGrid, UltraWinEditors, UltraWinTabControl,
// UltraWinTree and UltraWinToolbars are in the files beside this one.
using System.Collections.Generic;
using System.Windows.Forms;

namespace Infragistics.Shared
{
	public abstract class KeyedSubObjectBase
	{
		public string Key { get; protected set; }
	}
}

namespace Infragistics.Win
{
	public enum TextPlacement { BelowImage, AboveTextEditor }

	public class ValueListItemsCollection : List<string>
	{
		internal ComboBox Owner;

		public new void Add(string item)
		{
			base.Add(item);
			Owner.Items.Add(item);
		}
	}

	public class ValueList
	{
		public ValueListItemsCollection ValueListItems { get; } = new ValueListItemsCollection();
	}
}

namespace Infragistics.Win.Misc
{
	public class UltraLabel : Label { }

	public class UltraGroupBox : GroupBox { }
}
