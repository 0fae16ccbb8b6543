using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace KHCSharpLibrary.Combos
{
	/// <summary>
	/// An editable combo whose drop-down is a TreeView with check boxes. Value is the comma-separated
	/// text of the checked nodes, or what was typed into the box.
	/// </summary>
	public class CheckCombo : UserControl
	{
		private TextBox txtValue = new TextBox();
		private Button cmdDropDown = new Button();
		private TreeView treeDropDown = new TreeView();
		private ToolStripDropDown dropDown = new ToolStripDropDown();
		private string lastValue = "";
		private bool checkingNodes = false;

		/// <summary>Raised as the drop-down opens, so that the handler can fill TreeDropDown; then the nodes matching Value are checked.</summary>
		public event EventHandler DropDownShown;
		/// <summary>Raised when Value really changes: by a tick, in code, or typed and then left or ended with Enter.</summary>
		public event EventHandler ValueChanged;

		public CheckCombo()
		{
			txtValue.Dock = DockStyle.Fill;
			txtValue.Enter += new EventHandler(txtValue_Enter);
			txtValue.Leave += new EventHandler(txtValue_Leave);
			txtValue.KeyPress += new KeyPressEventHandler(txtValue_KeyPress);
			cmdDropDown.Dock = DockStyle.Right;
			cmdDropDown.Width = 20;
			cmdDropDown.Text = "▼";
			cmdDropDown.TabStop = false;
			cmdDropDown.Click += new EventHandler(cmdDropDown_Click);
			Controls.Add(txtValue);
			Controls.Add(cmdDropDown);
			Size = new Size(120, 23);

			treeDropDown.CheckBoxes = true;
			treeDropDown.AfterCheck += new TreeViewEventHandler(treeDropDown_AfterCheck);
			ToolStripControlHost hostTree = new ToolStripControlHost(treeDropDown);
			hostTree.Margin = Padding.Empty;
			hostTree.Padding = Padding.Empty;
			dropDown.Padding = Padding.Empty;
			dropDown.Items.Add(hostTree);
		}

		/// <summary>The checked items, or the typed text, comma-separated. Setting it checks the matching nodes.</summary>
		public string Value
		{
			get { return txtValue.Text; }
			set
			{
				txtValue.Text = value;
				CheckNodes();
				CommitValue();
			}
		}

		/// <summary>只读状态，只能选择已有内容: the text cannot be typed, only picked from the nodes.</summary>
		public bool ReadOnly
		{
			get { return txtValue.ReadOnly; }
			set { txtValue.ReadOnly = value; }
		}

		/// <summary>Whether the text box is highlighted while it has the focus.</summary>
		public bool IsHightlited { get; set; }

		public ImageList TreeImageList
		{
			get { return treeDropDown.ImageList; }
			set { treeDropDown.ImageList = value; }
		}

		public TreeView TreeDropDown
		{
			get { return treeDropDown; }
		}

		public void ClearAllNodes()
		{
			treeDropDown.Nodes.Clear();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) dropDown.Dispose();
			base.Dispose(disposing);
		}

		// The items of Value, trimmed, blanks left out.
		private List<string> ValueItems()
		{
			List<string> items = new List<string>();
			foreach (string item in txtValue.Text.Split(','))
			{
				if (item.Trim().Length > 0) items.Add(item.Trim());
			}
			return items;
		}

		// Checks the nodes whose text is an item of Value, and unchecks the others.
		private void CheckNodes()
		{
			List<string> items = ValueItems();
			checkingNodes = true;
			foreach (TreeNode node in treeDropDown.Nodes)
			{
				node.Checked = items.Contains(node.Text.Trim());
			}
			checkingNodes = false;
		}

		private void CommitValue()
		{
			if (txtValue.Text == lastValue) return;
			lastValue = txtValue.Text;
			if (ValueChanged != null) ValueChanged(this, EventArgs.Empty);
		}

		private void cmdDropDown_Click(object sender, EventArgs e)
		{
			CommitValue();
			treeDropDown.Font = Font;
			treeDropDown.Size = new Size(Width, 200);
			dropDown.Show(this, new Point(0, Height));
			if (DropDownShown != null) DropDownShown(this, EventArgs.Empty);
			CheckNodes();
		}

		// A node ticked adds its text to Value, one unticked takes it out; the other items stay.
		private void treeDropDown_AfterCheck(object sender, TreeViewEventArgs e)
		{
			if (checkingNodes) return;
			List<string> items = ValueItems();
			string text = e.Node.Text.Trim();
			if (e.Node.Checked && !items.Contains(text)) items.Add(text);
			if (!e.Node.Checked) items.RemoveAll(delegate(string item) { return item == text; });
			Value = string.Join(",", items.ToArray());
		}

		private void txtValue_Enter(object sender, EventArgs e)
		{
			if (IsHightlited) txtValue.BackColor = SystemColors.Info;
		}

		private void txtValue_Leave(object sender, EventArgs e)
		{
			txtValue.ResetBackColor();
			CommitValue();
		}

		// What is typed in the box reaches the control's own KeyPress handlers; Enter ends the typing.
		private void txtValue_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == (char)Keys.Enter) CommitValue();
			OnKeyPress(e);
		}
	}
}
