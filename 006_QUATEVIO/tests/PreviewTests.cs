/*
 * Clicks the main window's preview button and checks the report it opens: one page, built on the
 * very table the grid shows, with a row per grid row.
 */
using System;
using System.Data;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using ReportLibrary;
using Xunit;

namespace QUATEVIO.Tests
{
	// The main window's 打印预览 button: the table it shows, previewed as a report (005's ReportDocument).
	[Collection("db")]
	public class PreviewTests
	{
		[Fact]
		public void The_preview_button_shows_the_main_windows_table_as_a_report()
		{
			string user = Db.NewUser("王五");
			Assert.Equal("OK", DBConn.SaveSelected("", "002", user, DBConn.GetServerTime().ToString(), "127.0.0.1"));
			Assert.True(Program.Start(AppDomain.CurrentDomain.BaseDirectory));
			using (var form = new MainForm())
			{
				form.Show();
				DataTable table = (DataTable)form.Controls.OfType<DataGrid>().Single().DataSource;
				Button button = form.Controls.OfType<Button>().Single(b => b.Text == "打印预览");

				// The preview is modal: a timer, run by its loop, waits for its layout and closes it.
				PrintPreviewDialog preview = null;
				string caption = null;
				var timer = new System.Windows.Forms.Timer { Interval = 200 };
				timer.Tick += (s, e) =>
				{
					PrintPreviewDialog open = Application.OpenForms.OfType<PrintPreviewDialog>().FirstOrDefault(d => d.Visible);
					if (open == null) return;
					timer.Stop();
					preview = open;
					DateTime until = DateTime.Now.AddSeconds(20);
					// The caption gains its page count once layout is done. Waiting for it, up to
					// 20 s, keeps the check from reading an earlier caption.
					while (!open.Text.Contains("分为") && DateTime.Now < until) { Application.DoEvents(); Thread.Sleep(20); }
					caption = open.Text;
					open.Close();
				};
				timer.Start();
				button.PerformClick();
				// Stopped in case the tick never found a dialog.
				timer.Stop();

				Assert.NotNull(preview);
				Assert.StartsWith("--打印预览分为 1 页", caption);
				ReportDocument report = Assert.IsType<ReportDocument>(preview.Document);
				Assert.Same(table, report.PageTable);
				DataTable rows = report.GetReportTable();
				Assert.Equal(table.Rows.Count, rows.Rows.Count);
				// Report rows hold name/user in the first column and the class 002 mark in the
				// third, matching the grid.
				Assert.Contains(rows.Rows.Cast<DataRow>(), r => r[0].ToString() == "王五/" + user && r[2].ToString() == "√");
			}
		}
	}
}
