/*
 * Checks the Public and XmlTableStore helpers that the updater and QUATEVIO share: the one-row
 * settings table saved to and read from XML, the keyed cipher, the letter code, month lengths and
 * the rights check. Each test uses its own temporary file or puts back the static state it
 * changes.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace UpdateEr.Tests
{
	// The rules the updater and QUATEVIO rest on in Public and XmlTableStore.
	public class PublicTests
	{
		[Fact]
		public void Settings_table_is_written_and_read_back()
		{
			string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".Config");
			DataTable config = XmlTableStore.ConfigTable();
			config.Rows[0]["SqlServer"] = "127.0.0.1,1433";
			config.Rows[0]["SoftVer"] = "1.0.1";
			XmlTableStore.SaveDataTableToXML(config, path);
			XmlTableStore.SaveDataTableToXML(config, path); // an existing file is replaced

			DataTable read = XmlTableStore.ReadDataTaBleFromXML(path);
			Assert.Equal(1, read.Rows.Count);
			// SystemName is never set here, so the value read back is the default that ConfigTable
			// puts in its row.
			Assert.Equal("消防支队食堂就餐提醒系统", read.Rows[0]["SystemName"]);
			Assert.Equal("127.0.0.1,1433", read.Rows[0]["SqlServer"]);
			Assert.Equal("1.0.1", read.Rows[0]["SoftVer"]);
			Assert.Null(XmlTableStore.ReadDataTaBleFromXML(path + ".missing"));
		}

		[Fact]
		public void Settings_that_cannot_be_written_are_not_taken_as_saved()
		{
			string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "System.Config");
			// The folder in the path is never created, so the save must throw instead of returning
			// as if it had written.
			Assert.Throws<DirectoryNotFoundException>(() => XmlTableStore.SaveDataTableToXML(XmlTableStore.ConfigTable(), path));
		}

		[Fact]
		public void Encode_then_DeCode_gives_the_text_back_and_a_wrong_key_does_not()
		{
			string secret = Public.Encode("MessAlert", "口令 pass-1");
			Assert.NotEqual("口令 pass-1", secret);
			Assert.Equal("口令 pass-1", Public.DeCode("MessAlert", secret));
			Assert.NotEqual("口令 pass-1", Public.DeCode("WrongKey", secret));
		}

		[Fact]
		public void AddSec_gives_a_twelve_letter_code()
		{
			// Empty input gives empty output; other input gives twelve capital letters, the same
			// each time and different when one letter changes.
			Assert.Equal("", Public.AddSec(""));
			string code = Public.AddSec("ABC");
			Assert.Equal(12, code.Length);
			Assert.Matches("^[A-Z]{12}$", code);
			Assert.Equal(code, Public.AddSec("ABC"));
			Assert.NotEqual(code, Public.AddSec("ABD"));
		}

		[Fact]
		public void GetMonthEndDay_knows_each_month()
		{
			Assert.Equal("31", Public.GetMonthEndDay("1"));
			// Only a month number is passed, so February follows the current year: 29 when it
			// divides by 4, else 28. Anything outside 1 to 12, including the empty string, gives
			// 30.
			Assert.Equal(DateTime.Now.Year % 4 == 0 ? "29" : "28", Public.GetMonthEndDay("2"));
			Assert.Equal("30", Public.GetMonthEndDay("11"));
			Assert.Equal("31", Public.GetMonthEndDay("12"));
			Assert.Equal("30", Public.GetMonthEndDay("13"));
			Assert.Equal("30", Public.GetMonthEndDay(""));
		}

		[Fact]
		public void CheckIsRule_finds_a_code_after_the_start_and_lets_a_client_through()
		{
			try
			{
				Public.currentRCS = ",R_001,R_003";
				Assert.True(Public.CheckIsRule("R_003"));
				Assert.False(Public.CheckIsRule("R_002"));
				Public.currentRCS = "CLIENT";
				Assert.True(Public.CheckIsRule("R_006"));
			}
			finally
			{
				// currentRCS is static and shared, so it is cleared even when an assertion fails.
				Public.currentRCS = null;
			}
		}
	}
}
