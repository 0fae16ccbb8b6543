using System;
using System.Data.SqlClient;
using System.IO;
using UpdateEr;
using Xunit;

namespace QUATEVIO.Tests
{
	// The program's own start against the SQL Server stand-in (stubs/setup.sh starts it), shared by every test;
	// the rows a test makes belong to users named after this run, and go when the tests end.
	public class Db : IDisposable
	{
		public static readonly string Run = "t" + Guid.NewGuid().ToString("N").Substring(0, 8);
		static int users;

		public Db()
		{
			Public.configXml = XmlTableStore.ReadDataTaBleFromXML(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Public.configFile));
			if (!DBConn.DbIsAvailable())
				throw new InvalidOperationException("The SQL Server stand-in does not answer: run bash stubs/setup.sh");
			Assert.True(Program.Start(AppDomain.CurrentDomain.BaseDirectory));
		}

		// A user of the users database (table account), as the program's users sign in.
		public static string NewUser(string name, string password = "secret")
		{
			string email = Run + "_" + (++users) + "@example.org";
			Exec("insert into account (email,password,name) values (@email,@password,@name)", "@email", email, "@password", password, "@name", name);
			return email;
		}

		public static void Exec(string sql, params object[] namesAndValues)
		{
			using (var conn = new SqlConnection(Public.connStr))
			{
				conn.Open();
				var sc = new SqlCommand(sql, conn);
				for (int i = 0; i < namesAndValues.Length; i += 2)
					sc.Parameters.AddWithValue((string)namesAndValues[i], namesAndValues[i + 1]);
				sc.ExecuteNonQuery();
			}
		}

		public void Dispose()
		{
			string[] userColumns = { "ESST_MAS_Results:doUserID", "ESST_MAS_Users:userName", "ESST_RuleCodes:userName", "ESST_MAS_EditLog:userName", "account:email" };
			foreach (string tc in userColumns)
				Exec("delete from " + tc.Split(':')[0] + " where " + tc.Split(':')[1] + " like @run", "@run", Run + "%");
		}
	}

	[CollectionDefinition("db")]
	public class DbCollection : ICollectionFixture<Db>
	{
	}
}
