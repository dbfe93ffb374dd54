// Stand-in for Infragistics.Win.UltraWinEditors (see Win.cs): a text box whose drop-down button
// shows its control and raises AfterEditorButtonCloseUp when that closes.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
	public class DropDownEditorButton : Shared.KeyedSubObjectBase
	{
		public DropDownEditorButton(string key) { Key = key; }
		public Control Control { get; set; }
	}

	public class EditorButtonEventArgs : EventArgs
	{
		public EditorButtonEventArgs(DropDownEditorButton button) { Button = button; }
		public DropDownEditorButton Button { get; }
	}

	public delegate void EditorButtonEventHandler(object sender, EditorButtonEventArgs e);

	public class UltraTextEditor : TextBox
	{
		public UltraTextEditor()
		{
			Button button = new Button { Text = "...", Dock = DockStyle.Right, Width = 24, Cursor = Cursors.Default };
			// A single "..." button here drops down every entry in ButtonsRight, where
			// Infragistics draws a separate button for each editor button.
			button.Click += (sender, e) => ButtonsRight.ForEach(DropDown);
			Controls.Add(button);
		}

		public event EditorButtonEventHandler AfterEditorButtonCloseUp;

		public List<DropDownEditorButton> ButtonsRight { get; } = new List<DropDownEditorButton>();

		private ToolStripDropDown dropDown;

		private void DropDown(DropDownEditorButton button)
		{
			if (dropDown == null) {
				dropDown = new ToolStripDropDown { Padding = Padding.Empty };
				dropDown.Items.Add(new ToolStripControlHost(button.Control) { AutoSize = false, Size = button.Control.Size });
				dropDown.Closed += (sender, e) => AfterEditorButtonCloseUp?.Invoke(this, new EditorButtonEventArgs(button));
				// The drop-down stands outside the form: its control binds through the editor's context.
				button.Control.BindingContext = BindingContext;
			}
			dropDown.Show(this, 0, Height);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) dropDown?.Dispose();
			base.Dispose(disposing);
		}
	}
}
