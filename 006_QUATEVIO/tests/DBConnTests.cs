/*
 * Tests each DBConn call against the test database, on rows owned by users that Db.NewUser makes
 * for this run. The shared Db fixture runs Program.Start first, so Public holds the settings every
 * call needs. Tests that change shared state, such as the culture, alert times, password or
 * currentRCS, restore it in finally blocks.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Threading;
using UpdateEr;
using Xunit;

namespace QUATEVIO.Tests
{
	// Each job of DBConn as the program calls it, against the stand-in, on rows the test makes.
	[Collection("db")]
	public class DBConnTests
	{
		/// <summary>
		/// Uses the server's date rather than the local one, since the queries compare against the
		/// server's day.
		/// </summary>
		static readonly DateTime Today = DBConn.GetServerTime().Date;
		static string Day(DateTime d) { return d.Date.ToString().Replace(" 0:00:00", ""); }
		static string[] Meals(DataTable t) { return t.Rows.Cast<DataRow>().Select(r => r["itemClassID"].ToString()).OrderBy(c => c).ToArray(); }

		[Fact]
		public void A_users_meal_choices_are_saved_read_and_deleted()
		{
			string user = Db.NewUser("李四");
			// SaveSelected takes a meal class, the user, the time as text and an IP. Here that is
			// class 002 today at 11:00, 001 tomorrow at 7:00 and 003 yesterday at 18:00.
			Assert.Equal("OK", DBConn.SaveSelected("", "002", user, Today.AddHours(11).ToString(), "10.0.0.1"));
			Assert.Equal("OK", DBConn.SaveSelected("", "001", user, Today.AddDays(1).AddHours(7).ToString(), "10.0.0.1"));
			Assert.Equal("OK", DBConn.SaveSelected("", "003", user, Today.AddDays(-1).AddHours(18).ToString(), "10.0.0.1"));
			Assert.StartsWith("保存错误：", DBConn.SaveSelected("", "002", user, "not a date", "10.0.0.1")); // the server's error comes back

			DataTable today = DBConn.GetTodaySelected(user);
			// GetTodaySelected returns today's and tomorrow's rows but not yesterday's, with the
			// user's real name and IP.
			Assert.Equal(new[] { "001", "002" }, Meals(today));
			Assert.Equal("李四", today.Rows[0]["name"]);
			Assert.Equal("10.0.0.1", today.Rows[0]["doIP"]);
			Assert.Equal(new[] { "003" }, Meals(DBConn.GetDaySelected(user, Today.AddDays(-1))));

			CultureInfo culture = Thread.CurrentThread.CurrentCulture;
			Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US"); // its dates ("12:00:00 AM 23:59:59") the server does not take
			try { Assert.NotEqual("OK", DBConn.DeleteSelected("", "", user, "", "")); }
			finally { Thread.CurrentThread.CurrentCulture = culture; }
			Assert.Equal(new[] { "001", "002" }, Meals(DBConn.GetTodaySelected(user)));
			Assert.Equal("OK", DBConn.DeleteSelected("", "", user, "", "")); // the failed one left the connection closed
			// A delete under the usual culture clears both rows GetTodaySelected showed and leaves
			// yesterday's.
			Assert.Empty(DBConn.GetTodaySelected(user).Rows);
			Assert.Equal(new[] { "003" }, Meals(DBConn.GetDaySelected(user, Today.AddDays(-1))));
		}

		[Fact]
		public void An_administrators_edit_replaces_a_meal_and_is_logged()
		{
			string user = Db.NewUser("王五"), admin = Db.NewUser("管理员甲"), admin2 = Db.NewUser("管理员乙");
			Assert.Equal("OK", DBConn.SaveSelected("", "002", user, Today.AddHours(11).ToString(), ""));

			// SaveSelected_ is the administrator's edit. It leaves a single row for that day and
			// class, timed 01:01:01 and marked adminMod 1.
			Assert.Equal("OK", DBConn.SaveSelected_("002", user, Day(Today)));
			DataRow meal = DBConn.GetDaySelected(user, Today).Rows.Cast<DataRow>().Single();
			Assert.Equal(Today.AddHours(1).AddMinutes(1).AddSeconds(1), meal["doDateTime"]);
			Assert.Equal(1, meal["adminMod"]);
			Assert.Equal("OK", DBConn.DeleteSelected_("002", user, Day(Today)));
			Assert.Empty(DBConn.GetDaySelected(user, Today).Rows);

			Assert.Equal("OK", DBConn.SaveEditLog(Today.AddHours(8).ToString(), "午餐 √", user, admin));
			Assert.Equal("OK", DBConn.SaveEditLog(Today.AddHours(9).ToString(), "午餐 ×", user, admin2));
			// The later of the two entries wins, given as the administrator's user name with the
			// real name in brackets. A day without entries gives null.
			Assert.Equal(admin2 + "(管理员乙)", DBConn.GetLastEditLog(user, Day(Today))[0]);
			Assert.Null(DBConn.GetLastEditLog(user, Day(Today.AddDays(-1))));
		}

		[Fact]
		public void Results_give_a_row_per_day_and_the_totals()
		{
			string user = Db.NewUser("赵六");
			DateTime d3 = new DateTime(2026, 3, 3), d5 = new DateTime(2026, 3, 5);
			DBConn.SaveSelected("", "001", user, d3.AddHours(7).ToString(), "");
			DBConn.SaveSelected("", "002", user, d3.AddHours(11).ToString(), "");
			DBConn.SaveSelected("", "003", user, d5.AddHours(18).ToString(), "");

			DataTable range = DBConn.GetResults(user, "", "", d3.ToString(), d5.AddHours(23).AddMinutes(59).ToString()).Tables[0];
			// Every day of the range gets a row, even one with no meals, with the date unpadded; a
			// totals row comes last.
			Assert.Equal(new[] { "2026-3-3", "2026-3-4", "2026-3-5", "合计" }, range.Rows.Cast<DataRow>().Select(r => r["日期"].ToString()));
			// The first five columns are the date, the user with real name, and classes 001 to 003
			// as √ or DBNull. The last column holds a time from one of that day's rows.
			Assert.Equal(new object[] { "2026-3-3", user + "(赵六)", "√", "√", DBNull.Value }, range.Rows[0].ItemArray.Take(5));
			Assert.Contains(range.Rows[0]["确认时间"], new[] { d3.AddHours(7).ToString(), d3.AddHours(11).ToString() });
			Assert.Equal(new object[] { "2026-3-4", user + "(赵六)", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value }, range.Rows[1].ItemArray);
			Assert.Equal("√", range.Rows[2]["晚餐"]);
			// Totals are counts as text, with the user and time columns left empty.
			Assert.Equal(new object[] { "合计", "", "1", "1", "1", "" }, range.Rows[3].ItemArray);

			DataTable month = DBConn.GetResultsByMonth(d3, user).Tables[0];
			// GetResultsByMonth gives one row per day of the month plus totals. A 31-day month
			// makes 32 rows, with day n at index n-1 and counts as integers.
			Assert.Equal(32, month.Rows.Count);
			Assert.Equal(new object[] { "2026年3月3日", 1, 1, 0 }, month.Rows[2].ItemArray);
			Assert.Equal(new object[] { "2026年3月5日", 0, 0, 1 }, month.Rows[4].ItemArray);
			Assert.Equal(new object[] { "合计", 1, 1, 1 }, month.Rows[31].ItemArray);
		}

		[Fact]
		public void Results_by_IP_count_the_meals_saved_from_that_IP()
		{
			string user = Db.NewUser("钱七");
			DateTime d = new DateTime(2033, 7, 3);
			DBConn.SaveSelected("", "002", user, d.AddHours(11).AddMinutes(30).ToString(), "10.31.0.1");
			DBConn.SaveSelected("", "003", user, d.AddHours(18).ToString(), "10.31.0.2");

			// Filtering on one IP counts only the class 002 row saved from it, not the 003 row
			// saved from the other IP.
			DataTable byIP = DBConn.GetResults(user, "", "10.31.0.1", "2033-7-3 0:00:00", "2033-7-5 23:59:59").Tables[0];
			Assert.Equal(new object[] { "合计", "", "0", "1", "0", "" }, byIP.Rows[3].ItemArray);
		}

		[Fact]
		public void Results_by_month_count_the_days_of_that_years_February()
		{
			string user = Db.NewUser("孙八");
			// Either year picked is a leap year. When the current one is not, 30 rows show the
			// month length comes from the requested year.
			int year = DateTime.Now.Year % 4 == 0 ? 2036 : 2032;   // a leap year other than the current one
			DBConn.SaveSelected("", "002", user, new DateTime(year, 2, 29, 11, 0, 0).ToString(), "");

			DataTable month = DBConn.GetResultsByMonth(new DateTime(year, 2, 1), user).Tables[0];
			Assert.Equal(30, month.Rows.Count);
			// The 29th day sits at index 28, and the totals row at 29.
			Assert.Equal(new object[] { year + "年2月29日", 0, 1, 0 }, month.Rows[28].ItemArray);
			Assert.Equal(new object[] { "合计", 0, 1, 0 }, month.Rows[29].ItemArray);
		}

		[Fact]
		public void A_users_IP_is_registered_once_made_administrator_and_deleted()
		{
			// Eight hex letters of the run name make IP text that no other run shares, so
			// UsersForIP finds only this user.
			string user = Db.NewUser("孙七"), ip = "10.9." + Db.Run.Substring(1, 8);
			Assert.Equal("OK", DBConn.SaveUserIP(user, ip));
			// Saving the same pair again still answers OK and, as the Single below shows, leaves
			// one row.
			Assert.Equal("OK", DBConn.SaveUserIP(user, ip));
			Assert.NotEqual("OK", DBConn.SaveUserIP(user + new string('x', 100), ip)); // too long for userName: the server's error comes back
			DataRow row = DBConn.UsersIPs(user, "").Tables[0].Rows.Cast<DataRow>().Single();
			Assert.Equal(user, DBConn.UsersForIP(ip).Rows.Cast<DataRow>().Single()["userName"]);
			Assert.Single(DBConn.UsersIPs("", ip).Tables[0].Rows);

			string id = row["autoID"].ToString();
			Assert.False(DBConn.CheckUserIsAdmin(user));
			// Admin status lives on the IP row found by its autoID, so deleting that row also ends
			// it.
			Assert.Equal("OK", DBConn.UpdateUserAdmin(id, "1"));
			Assert.True(DBConn.CheckUserIsAdmin(user));
			Assert.Equal("OK", DBConn.DelUserIp(id));
			Assert.Empty(DBConn.UsersIPs(user, "").Tables[0].Rows);
			Assert.False(DBConn.CheckUserIsAdmin(user));
		}

		[Fact]
		public void An_administrators_rights_are_stored_replaced_checked_and_deleted()
		{
			string admin = Db.NewUser("周八");
			Assert.Null(DBConn.GetAdminRuleCode(admin));
			Assert.Equal("OK", DBConn.UpdateAdminRuleCode(admin, ",R_001,R_002"));
			// The second call replaces the first code list rather than adding to it.
			Assert.Equal("OK", DBConn.UpdateAdminRuleCode(admin, ",R_001,R_003"));
			try
			{
				Public.currentRCS = DBConn.GetAdminRuleCode(admin);
				Assert.Equal(",R_001,R_003", Public.currentRCS);
				Assert.True(Public.CheckIsRule("R_003"));
				Assert.False(Public.CheckIsRule("R_002"));
			}
			finally
			{
				Public.currentRCS = null;
			}
			Assert.Equal("OK", DBConn.DeleteAdminRuleCode(admin));
			Assert.Null(DBConn.GetAdminRuleCode(admin));
		}

		[Fact]
		public void Alert_times_are_updated_and_read_back()
		{
			DataRow old = DBConn.GetAlertTime().Rows[0];
			try
			{
				Assert.Equal("OK", DBConn.UpdateAlertTime("1900-1-1 7:30:00", "1900-1-1 9:00:00", "1"));
				DataTable alert = DBConn.GetAlertTime();
				Assert.Equal(new object[] { new DateTime(1900, 1, 1, 7, 30, 0), new DateTime(1900, 1, 1, 9, 0, 0), 1 }, alert.Rows.Cast<DataRow>().Single().ItemArray);
			}
			finally
			{
				// The alert times are one shared row, not tied to a test user, so the old values
				// are written back with plain SQL.
				Db.Exec("update ESST_AlertTime set startTime=@s,endTime=@e,isMod=@m", "@s", old["startTime"], "@e", old["endTime"], "@m", old["isMod"]);
			}
		}

		[Fact]
		public void The_users_database_checks_passwords_and_gives_names()
		{
			string user = Db.NewUser("吴九", "pass-9");
			Assert.True(DBConn.UserIsRight(user, "pass-9"));
			Assert.False(DBConn.UserIsRight(user, "pass-8"));
			Assert.Equal("吴九", DBConn.GetUserRealName(user));
			Assert.Equal("", DBConn.GetUserRealName(user + ".missing"));
			Assert.Contains(DBConn.GetAllUsers().Tables[0].Rows.Cast<DataRow>(), r => r["email"].ToString() == user && r["name"].ToString() == "吴九");
			Assert.Equal("OK", DBConn.CheckUsersDBConn());
		}

		[Fact]
		public void The_server_answers_with_its_time_and_refuses_a_wrong_password()
		{
			Assert.True(DBConn.DbIsAvailable());
			DateTime time = DBConn.GetServerTime();
			Assert.InRange(time, DateTime.Now.AddMinutes(-1), DateTime.Now.AddMinutes(1));
			Assert.Equal(0, time.Ticks % TimeSpan.TicksPerSecond); // read back from the server's text, not DateTime.Now

			object pwd = Public.configXml.Rows[0]["SqlPwd"];
			try
			{
				// DbIsAvailable reads SqlPwd from Public.configXml on each call, so changing the
				// row changes the next connection attempt.
				Public.configXml.Rows[0]["SqlPwd"] = Public.Encode("ESST_PWD", "wrong-password");
				Assert.False(DBConn.DbIsAvailable());
			}
			finally
			{
				Public.configXml.Rows[0]["SqlPwd"] = pwd;
				Assert.True(DBConn.DbIsAvailable());
			}
		}
	}
}
