/*
 * Runs the start as the program does and opens the main window. Its caption is the system name
 * from the settings, and its grid holds today's table with a totals row last.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using UpdateEr;
using Xunit;

namespace QUATEVIO.Tests
{
	[Collection("db")]
	public class StartTests
	{
		[Fact]
		public void The_start_opens_the_main_window_with_todays_table()
		{
			string user = Db.NewUser("张三");
			// Server time is used so the rows fall on the day MainForm asks for.
			string now = DBConn.GetServerTime().ToString();
			Assert.Equal("OK", DBConn.SaveSelected("", "001", user, now, "127.0.0.1"));
			Assert.Equal("OK", DBConn.SaveSelected("", "003", user, now, "127.0.0.1"));

			Assert.True(Program.Start(AppDomain.CurrentDomain.BaseDirectory));
			Assert.StartsWith("Data Source=127.0.0.1;", Public.usersDbInfo);
			using (var form = new MainForm())
			{
				form.Show();
				Assert.Equal("消防支队食堂就餐提醒系统", form.Text);
				DataGrid grid = form.Controls.OfType<DataGrid>().Single();
				DataTable table = (DataTable)grid.DataSource;
				Assert.Equal(4, grid.TableStyles[0].GridColumnStyles.Count);

				DataRow mine = table.Rows.Cast<DataRow>().Single(r => r[0].ToString() == "张三/" + user);
				Assert.Equal(new object[] { "张三/" + user, "√", DBNull.Value, "√" }, mine.ItemArray);
				DataRow total = table.Rows[table.Rows.Count - 1];
				Assert.Equal("合计", total[0]);
				// Each total is the count of √ marks in its column, as text.
				for (int c = 1; c <= 3; c++)
					Assert.Equal(table.Rows.Cast<DataRow>().Count(r => r[c].ToString() == "√").ToString(), total[c]);
			}
		}
	}
}
