/*
 * Drives CheckCombo on a shown form with window messages. Typed characters and mouse clicks reach
 * it through its window procedure, and a counter records every ValueChanged. The tests cover when
 * ValueChanged fires, how ticks and typed items merge into Value, and that ReadOnly stops only
 * typing.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using KHCSharpLibrary.Combos;
using Xunit;

namespace KHCSharpLibrary.Tests
{
	// CheckCombo on a shown form, driven as the dialogs of ReportLibrary drive it (FrmFieldFind, FrmReportField).
	public class CheckComboTests : IDisposable
	{
		Form form = new Form();
		CheckCombo combo = new CheckCombo();
		Button other = new Button();
		int changes;

		public CheckComboTests()
		{
			combo.ValueChanged += delegate { changes++; };
			other.Top = 40;
			form.Controls.Add(combo);
			form.Controls.Add(other);
			form.Show();
			// Lets the form show and create its handles before messages are sent.
			Application.DoEvents();
		}

		public void Dispose()
		{
			form.Dispose();
		}

		TextBox Box()
		{
			return combo.Controls.OfType<TextBox>().Single();
		}

		void Open()
		{
			combo.Controls.OfType<Button>().Single().PerformClick();
			Application.DoEvents();
		}

		// Input as the system hands it to a window: a message to its window procedure.
		static void Send(Control control, int msg, int wParam, int lParam)
		{
			// WndProc is protected, so it is reached by reflection to handle the message as if the
			// system had sent it.
			MethodInfo wndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
			wndProc.Invoke(control, new object[] { Message.Create(control.Handle, msg, (IntPtr)wParam, (IntPtr)lParam) });
			Application.DoEvents();
		}

		// Keys typed into the focused text box (WM_CHAR).
		void Type(string text)
		{
			Box().Focus();
			foreach (char c in text)
				Send(Box(), 0x0102, c, 0);
		}

		// A mouse click on a node's check box (WM_LBUTTONDOWN, WM_LBUTTONUP).
		void Tick(TreeNode node)
		{
			// lParam packs y in the high 16 bits and x in the low, with x 8 px left of the node's
			// text, on its check box. For example, a node at X 40, Y 16, height 16 gives y 24 and
			// x 32.
			int at = ((node.Bounds.Y + node.Bounds.Height / 2) << 16) | (node.Bounds.X - 8);
			Send(combo.TreeDropDown, 0x0201, 1, at);
			Send(combo.TreeDropDown, 0x0202, 0, at);
		}

		void AddNodes(params string[] names)
		{
			foreach (string name in names)
				combo.TreeDropDown.Nodes.Add(name);
		}

		bool[] Checks()
		{
			return combo.TreeDropDown.Nodes.Cast<TreeNode>().Select(n => n.Checked).ToArray();
		}

		[Fact]
		public void Field_picker_fills_on_opening_takes_ticks_and_typing_and_reads_back()
		{
			int shown = 0;
			char key = '\0';
			combo.DropDownShown += delegate
			{
				shown++;
				combo.ClearAllNodes();
				AddNodes("姓名", "部门", "金额");
			};
			// As FrmFieldFind's and FrmReportField's handlers do: write the normalised value back.
			combo.ValueChanged += delegate { combo.Value = combo.Value.Trim().Replace(", ", ","); };
			combo.KeyPress += delegate(object sender, KeyPressEventArgs e) { key = e.KeyChar; };

			// The handler above rewrites Value inside ValueChanged. The loop ends because a set
			// that leaves the text as it is raises nothing.
			combo.Value = "部门";
			Open();
			Assert.Equal(1, shown);
			Assert.True(combo.TreeDropDown.Visible);
			Assert.Equal(new[] { false, true, false }, Checks());
			Tick(combo.TreeDropDown.Nodes[2]);
			Assert.Equal("部门,金额", combo.Value);
			// Setting the first value counted 1 and the tick counted 2. Opening the drop-down and
			// the handler's rewrite of the same text added none.
			Assert.Equal(2, changes);

			combo.Value = " 姓名, 金额 ";
			Assert.Equal("姓名,金额", combo.Value);
			Assert.Equal(new[] { true, false, true }, Checks());
			// The set counts 3, and the handler's trimmed rewrite counts 4.
			Assert.Equal(4, changes);

			combo.Value = "";
			Type("张三\r");
			Assert.Equal('\r', key);
			Assert.Equal("张三", combo.Value);
			// Clearing counts 5. Enter commits the typed text for 6 and also reaches the combo's
			// KeyPress.
			Assert.Equal(6, changes);

			combo.ReadOnly = true;
			Type("李");
			Assert.Equal("张三", combo.Value);
		}

		[Fact]
		public void ValueChanged_comes_only_on_a_real_change_and_typing_counts_once_the_box_is_left()
		{
			combo.Value = "A";
			combo.Value = "A";
			Assert.Equal(1, changes);

			combo.Value = "";
			Type("B");
			Assert.Equal("B", combo.Value);
			Assert.Equal(2, changes);
			other.Focus();
			Application.DoEvents();
			// Leaving the box commits the typed B.
			Assert.Equal(3, changes);
		}

		[Fact]
		public void Setting_Value_checks_the_matching_nodes_and_ticks_keep_the_typed_items()
		{
			AddNodes("A", "B", "C");
			combo.TreeDropDown.Nodes[1].Checked = true;
			combo.Value = " A , X";
			// Ticking B first set Value to B. Setting ' A , X' then checks A alone, since X
			// matches no node.
			Assert.Equal(new[] { true, false, false }, Checks());

			combo.TreeDropDown.Nodes[0].Checked = false;
			Assert.Equal("X", combo.Value);
			combo.TreeDropDown.Nodes[2].Checked = true;
			// Ticks keep the typed X and add C at the end.
			Assert.Equal("X,C", combo.Value);
			Assert.Equal(new[] { false, false, true }, Checks());
		}

		[Fact]
		public void ReadOnly_still_takes_ticks_and_values_set_in_code()
		{
			combo.ReadOnly = true;
			AddNodes("A", "B");
			combo.TreeDropDown.Nodes[1].Checked = true;
			Assert.Equal("B", combo.Value);
			combo.Value = "A";
			Assert.Equal(new[] { true, false }, Checks());
			// The tick counted 1 and the set counted 2.
			Assert.Equal(2, changes);
		}
	}
}
