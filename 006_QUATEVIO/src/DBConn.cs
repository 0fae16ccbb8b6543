/*
 * Static data-access helpers that record, query and report meal selections in ESST_MAS_Results,
 * and manage user IP bindings, admin flags, rule codes, alert times and edit logs. Most methods
 * share the single connection Public.conn. Adapter fills open and close it on their own, while
 * commands open it explicitly and close it in finally or catch blocks. User names are resolved
 * against a second database, whose connection string is the first '|'-separated field of
 * Public.usersDbInfo. Report builders return string tables with a check mark per meal and a
 * closing totals row.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using UpdateEr;

namespace QUATEVIO
{
	/// <summary>
	/// All members are static and rely on Public.conn and Public.usersDbInfo being set before any
	/// call; the instance constructor does nothing.
	/// </summary>
	public class DBConn
	{
		public DBConn()
		{
		}

		/// <summary>
		/// Reports true unless the Public.Conn call throws. Server and user come from the first row
		/// of Public.configXml, and the stored password is first passed through Public.DeCode with
		/// a fixed key.
		/// </summary>
		public static bool DbIsAvailable()
		{
			bool isAvailable = true;
			try
			{
				Public.Conn(Public.configXml.Rows[0]["SqlServer"].ToString(),Public.configXml.Rows[0]["SqlUser"].ToString(),Public.DeCode("ESST_PWD",Public.configXml.Rows[0]["SqlPwd"].ToString()));
			}
			catch
			{
				isAvailable = false;
			}
			return isAvailable;
		}

		/// <summary>
		/// Builds a per-user grid for the range, one row per distinct doUserID, with the mark
		/// columns filled for item classes 001, 002 and 003.
		/// </summary>
		public static DataTable TodayItem(string startDate,string endDate)
		{
			DataTable dt = new DataTable("Results");

			DataColumn c1 = new DataColumn("姓名/内网用户名");
			c1.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c1);

			DataColumn c2 = new DataColumn("早餐");
			c2.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c2);

			DataColumn c3 = new DataColumn("午餐");
			c3.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c3);

			DataColumn c4 = new DataColumn("晚餐");
			c4.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c4);

			// The always-true autoID condition lets every filter be appended with a leading "and".
			string sql = "select * from ESST_MAS_Results where autoID > 0";
			sql = sql + " and doDateTime >= @startDate and doDateTime <= @endDate";
			
			SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
			da.SelectCommand.Parameters.AddWithValue("@startDate",startDate ?? "");
			da.SelectCommand.Parameters.AddWithValue("@endDate",endDate ?? "");
			DataSet rsDB = new DataSet();

			da.Fill(rsDB,"Rs");

			// Linear scan keeps the distinct user IDs in first-seen order, so output rows follow
			// the order in which the query returned the records.
			ArrayList al = new ArrayList();
			for(int i = 0;i<rsDB.Tables[0].Rows.Count;i++)
			{
				DataRow dr = rsDB.Tables[0].Rows[i];
				bool exist = false;
				for(int j = 0;j<al.Count;j++)
				{
					if(al[j].ToString() == dr["doUserID"].ToString())
					{
						exist = true;
						break;
					}
				}
				if(!exist)
					al.Add(dr["doUserID"].ToString());
			}

			int breakfastTotal = 0;
			int lunchTotal = 0;
			int dinnerTotal = 0;
			// Totals count matching records, not users. A user with two 001 records shows a single
			// mark but adds 2 to breakfastTotal.
			for(int i = 0;i<al.Count;i++)
			{
				DataRow dr = dt.NewRow();
				String userID = al[i].ToString();
				// If GetUserRealName finds no account, this cell becomes "/" followed by the user
				// ID.
				dr[0]=GetUserRealName(userID)+"/"+userID;

				foreach(DataRow dr2 in rsDB.Tables[0].Rows)
				{
					if(dr2["doUserID"].ToString() == userID)
					{
						if(dr2["itemClassID"].ToString()=="001")
						{
							dr[1]="√";
							breakfastTotal++;
						}
						else if(dr2["itemClassID"].ToString()=="002")
						{
							dr[2]="√";
							lunchTotal++;
						}
						else if(dr2["itemClassID"].ToString()=="003")
						{
							dr[3]="√";
							dinnerTotal++;
						}
					}
				}
				dt.Rows.Add(dr);
			}

			// The totals row is appended last, so callers must skip the final row when iterating
			// users.
			DataRow dr1 = dt.NewRow();
			dr1[0]="合计";
			dr1[1]=breakfastTotal.ToString();
			dr1[2]=lunchTotal.ToString();
			dr1[3]=dinnerTotal.ToString();
			dt.Rows.Add(dr1);

			return dt;
		}

		/// <summary>
		/// Returns one row per calendar day from startDate to endDate inclusive, for one user or
		/// IP, plus a totals row. The username argument is ignored and replaced by a lookup.
		/// </summary>
		public static DataSet GetResults(string userID,string username,string userIP,string startDate,string endDate)
		{
			DataTable dt = new DataTable("Results");

			DataColumn c0 = new DataColumn("日期");
			c0.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c0);

			DataColumn c1 = new DataColumn("姓名/内网用户名");
			c1.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c1);

			DataColumn c2 = new DataColumn("早餐");
			c2.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c2);

			DataColumn c3 = new DataColumn("午餐");
			c3.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c3);

			DataColumn c4 = new DataColumn("晚餐");
			c4.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c4);

			DataColumn c5 = new DataColumn("确认时间");
			c5.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c5);

			username = GetUserRealName(userID);

			// Empty userID or userIP drops that filter. A null userID still passes the != "" test
			// and is bound as an empty string.
			string sql = "select * from ESST_MAS_Results where autoID > 0";
			if(userID!="")sql = sql + " and doUserID = @userID";
			if(userIP!="") sql = sql + " and doIP = @userIP";
			sql = sql + " and doDateTime >= @startDate and doDateTime <= @endDate";
			
			SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
			if(userID!="") da.SelectCommand.Parameters.AddWithValue("@userID",userID ?? "");
			if(userIP!="") da.SelectCommand.Parameters.AddWithValue("@userIP",userIP ?? "");
			da.SelectCommand.Parameters.AddWithValue("@startDate",startDate ?? "");
			da.SelectCommand.Parameters.AddWithValue("@endDate",endDate ?? "");
			DataSet ds = new DataSet();

			da.Fill(ds,"Rs");

			// Both dates must parse with Convert.ToDateTime, or the method throws after the query
			// has already run.
			DateTime startdt = Convert.ToDateTime(startDate);
			DateTime enddt = Convert.ToDateTime(endDate);

			int breakfastTotal = 0;
			int lunchTotal = 0;
			int dinnerTotal = 0;
			// The loop advances by whole days while keeping startdt's time of day. Only the year,
			// month and day parts feed dayText.
			for(DateTime day = startdt;day <= enddt; day = day.AddDays(1))
			{
				DataRow dr = dt.NewRow();
				string dayText = day.Year.ToString()+"-"+day.Month.ToString()+"-"+day.Day.ToString();

				DateTime dayStart = Convert.ToDateTime(dayText+" 0:00:00");
				DateTime dayEnd = Convert.ToDateTime(dayText+" 23:59:59");

				for(int bi = 0;bi<ds.Tables[0].Rows.Count;bi++)
				{
					DateTime dtTem = Convert.ToDateTime(ds.Tables[0].Rows[bi]["doDateTime"].ToString());
					// Both comparisons are strict, so records stamped exactly 0:00:00 or 23:59:59
					// are not counted for any day. Entries saved by SaveSelected_ at 1:01:01 fall
					// inside.
					if(dtTem>dayStart && dtTem<dayEnd)
					{
						if(ds.Tables[0].Rows[bi]["itemClassID"].ToString()=="001")
						{
							dr["早餐"]="√";
							breakfastTotal++;
						}
						else if(ds.Tables[0].Rows[bi]["itemClassID"].ToString()=="002")
						{
							dr["午餐"]="√";
							lunchTotal++;
						}
						else if(ds.Tables[0].Rows[bi]["itemClassID"].ToString()=="003")
						{
							dr["晚餐"]="√";
							dinnerTotal++;
						}
						// When several records match one day, this column keeps the doDateTime of
						// the last match in the query's row order.
						dr["确认时间"]=ds.Tables[0].Rows[bi]["doDateTime"].ToString();
					}
				}
				
				dr["日期"]=dayText;
				// Every day row gets the same "userID(realName)" label, even days with no records.
				dr["姓名/内网用户名"]=userID+"("+username+")";
				
				dt.Rows.Add(dr);
			}

			DataRow dr2 = dt.NewRow();
			dr2["日期"]="合计";
			dr2["姓名/内网用户名"]="";
			dr2["早餐"]=breakfastTotal.ToString();
			dr2["午餐"]=lunchTotal.ToString();
			dr2["晚餐"]=dinnerTotal.ToString();
			dr2["确认时间"]="";
			dt.Rows.Add(dr2);

			DataSet results = new DataSet();
			results.Tables.Add(dt);
			return results;
		}

		/// <summary>
		/// Returns one row per day of date's month with integer counts per meal class, plus a
		/// totals row. A null userID counts every user.
		/// </summary>
		public static DataSet GetResultsByMonth(DateTime date,string userID)
		{
			DataTable dt = new DataTable("Results");
			DataColumn c0 = new DataColumn("日期");
			c0.DataType = System.Type.GetType("System.String");
			dt.Columns.Add(c0);

			DataColumn c1 = new DataColumn("早 餐 ");
			c1.DataType = System.Type.GetType("System.Int32");
			dt.Columns.Add(c1);

			DataColumn c2 = new DataColumn("午 餐 ");
			c2.DataType = System.Type.GetType("System.Int32");
			dt.Columns.Add(c2);

			DataColumn c3 = new DataColumn("晚 餐 ");
			c3.DataType = System.Type.GetType("System.Int32");
			dt.Columns.Add(c3);

			// Row count follows the month length. A 30-day month yields 30 day rows, a totals row
			// and 90 count queries.
			int endDay = DateTime.DaysInMonth(date.Year, date.Month);

			int breakfastTotal = 0;
			int lunchTotal = 0;
			int dinnerTotal = 0;
			for(int i = 1;i<=endDay;i++)
			{
				DataRow dr = dt.NewRow();
				dr["日期"]=date.Year.ToString()+"年"+date.Month.ToString()+"月"+i.ToString()+"日";
				
				string sql = "";
				// The day text is built without zero padding and is embedded in the SQL literal,
				// so the server parses it as a date string.
				string itemDate = date.Year.ToString()+"-"+date.Month.ToString()+"-"+i.ToString();
				
				sql = "select count(*) as NC from ESST_MAS_Results where itemClassID = '001' and  doDateTime >= '"+itemDate+" 0:00:00' and doDateTime <= '"+itemDate+" 23:59:59'";
				if(userID!=null)
					sql = sql + " and doUserID = @userID";
				SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
				if(userID!=null)
					da.SelectCommand.Parameters.AddWithValue("@userID",userID);
				DataSet ds = new DataSet();
				da.Fill(ds,"NCS");
				// count(*) always returns one row, so Rows[0][0] exists even on days with no
				// records.
				int breakfasts = int.Parse(ds.Tables[0].Rows[0][0].ToString());
				breakfastTotal = breakfastTotal+breakfasts;
				dr["早 餐 "]=breakfasts;

				sql = "select count(*) as NC from ESST_MAS_Results where itemClassID = '002' and  doDateTime >= '"+itemDate+" 0:00:00' and doDateTime <= '"+itemDate+" 23:59:59'";
				if(userID!=null)
					sql = sql + " and doUserID = @userID";
				da = new SqlDataAdapter(sql,Public.conn);
				if(userID!=null)
					da.SelectCommand.Parameters.AddWithValue("@userID",userID);
				ds = new DataSet();
				da.Fill(ds,"NCS");
				int lunches = int.Parse(ds.Tables[0].Rows[0][0].ToString());
				lunchTotal = lunchTotal+lunches;
				dr["午 餐 "]=lunches;

				sql = "select count(*) as NC from ESST_MAS_Results where itemClassID = '003' and  doDateTime >= '"+itemDate+" 0:00:00' and doDateTime <= '"+itemDate+" 23:59:59'";
				if(userID!=null)
					sql = sql + " and doUserID = @userID";
				da = new SqlDataAdapter(sql,Public.conn);
				if(userID!=null)
					da.SelectCommand.Parameters.AddWithValue("@userID",userID);
				ds = new DataSet();
				da.Fill(ds,"NCS");
				int dinners = int.Parse(ds.Tables[0].Rows[0][0].ToString());
				dinnerTotal = dinnerTotal+dinners;
				dr["晚 餐 "]=dinners;

				dt.Rows.Add(dr);

			}

			DataRow dr2 = dt.NewRow();
			dr2["日期"]="合计";
			dr2["晚 餐 "]=dinnerTotal;
			dr2["早 餐 "]=breakfastTotal;
			dr2["午 餐 "]=lunchTotal;
			dt.Rows.Add(dr2);

			DataSet results = new DataSet();
			results.Tables.Add(dt);
			return results;
		}

		public static bool CheckUserByUser(string userName,string pwd)
		{
			return false;
		}

		public static DataTable CheckUserByIP(string ipAddress)
		{
			return null;
		}

		/// <summary>
		/// Inserts one selection record, with the real name looked up from the user database.
		/// Returns "OK" or an error text prefixed in Chinese.
		/// </summary>
		public static string SaveSelected(string alertDate,string itemClassID,string doUserID,string doDateTime,string doIP)
		{
			string result = "OK";
			// Open happens before the try, so a failure to open, or an already open Public.conn,
			// throws to the caller instead of returning a message.
			Public.conn.Open();
			try
			{
			SqlCommand sc = new SqlCommand("insert into ESST_MAS_Results (itemClassID,doUserID,doDateTime,doIP,name) values (@itemClassID,@doUserID,@doDateTime,@doIP,@name)",Public.conn);
			sc.Parameters.AddWithValue("@itemClassID",itemClassID ?? "");
			sc.Parameters.AddWithValue("@doUserID",doUserID ?? "");
			sc.Parameters.AddWithValue("@doDateTime",doDateTime ?? "");
			sc.Parameters.AddWithValue("@doIP",doIP ?? "");
			// GetUserRealName uses its own connection, so it can run while Public.conn is open.
			sc.Parameters.AddWithValue("@name",GetUserRealName(doUserID));
			sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = "保存错误："+eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Admin override: replaces any record of this class for the user on the given day with one
		/// flagged adminMod = 1.
		/// </summary>
		public static string SaveSelected_(string itemClassID,string doUserID,string doDateTime)
		{
			string result = "OK";
			// DeleteSelected_ must finish and close Public.conn before the Open below, since
			// opening an already open connection throws. A failed delete is raised as an exception
			// rather than returned.
			string deleteResult = DeleteSelected_(itemClassID,doUserID,doDateTime);
			if(deleteResult!="OK")
				throw new Exception(deleteResult);
			Public.conn.Open();
			try
			{
				SqlCommand sc = new SqlCommand("insert into ESST_MAS_Results (itemClassID,doUserID,doDateTime,name,adminMod) values (@itemClassID,@doUserID,@doDateTime,@name,1)",Public.conn);
				sc.Parameters.AddWithValue("@itemClassID",itemClassID ?? "");
				sc.Parameters.AddWithValue("@doUserID",doUserID ?? "");
				// doDateTime is a date-only string here, and the fixed time makes the record fall
				// strictly inside the day window that GetResults uses.
				sc.Parameters.AddWithValue("@doDateTime",doDateTime+" 1:01:01");
				sc.Parameters.AddWithValue("@name",GetUserRealName(doUserID));
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = "保存错误："+eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Removes the user's records of one class on the given day, plus any record stamped
		/// exactly at doDateTime. That is the day's midnight when the argument is date-only.
		/// </summary>
		public static string DeleteSelected_(string itemClassID,string doUserID,string doDateTime)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				// The strict day bounds skip records at exactly 0:00:00 or 23:59:59, but the
				// equality branch still catches the midnight one.
				SqlCommand sc = new SqlCommand("delete from ESST_MAS_Results where itemClassID = @itemClassID and ((doDateTime < @dayEnd and doDateTime > @dayStart) or doDateTime = @doDateTime) and doUserID = @doUserID",Public.conn);
				sc.Parameters.AddWithValue("@itemClassID",itemClassID ?? "");
				sc.Parameters.AddWithValue("@dayEnd",doDateTime+" 23:59:59");
				sc.Parameters.AddWithValue("@dayStart",doDateTime+" 0:00:00");
				sc.Parameters.AddWithValue("@doDateTime",doDateTime ?? "");
				sc.Parameters.AddWithValue("@doUserID",doUserID ?? "");
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = "保存错误："+eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Clears the user's current selection by server time: classes 002 and 003 on today's date
		/// and class 001 on the next day, the same pairing GetTodaySelected reads.
		/// </summary>
		public static string DeleteSelected(string alertDate,string itemClassID,string doUserID,string doDateTime,string doIP)
		{
			string result = "OK";

			try
			{
			Public.conn.Open();
			// GetServerTime runs while Public.conn is open. Its Fill leaves an open connection
			// open. Replace removes the midnight time only when the culture's date format renders
			// it as " 0:00:00".
			SqlCommand sc = new SqlCommand("delete from ESST_MAS_Results where doUserID=@doUserID and doDateTime >= '"+GetServerTime().Date.ToString()+"' and doDateTime <= '"+GetServerTime().Date.ToString().Replace(" 0:00:00","")+" 23:59:59' and (itemClassID='002' or itemClassID='003')",Public.conn);
			sc.Parameters.AddWithValue("@doUserID",doUserID ?? "");
			sc.ExecuteNonQuery();

			// Breakfast class 001 belongs to the following day, so tomorrow's window is deleted
			// separately.
			string nextDayText = GetServerTime().Date.AddDays(1).ToString();
			sc = new SqlCommand("delete from ESST_MAS_Results where doUserID=@doUserID and doDateTime >= '"+nextDayText+"' and doDateTime <= '"+nextDayText.Replace(" 0:00:00","")+" 23:59:59' and itemClassID='001'",Public.conn);
			sc.Parameters.AddWithValue("@doUserID",doUserID ?? "");
			sc.ExecuteNonQuery();

			Public.conn.Close();
			}
			catch(Exception eee)
			{
				Public.conn.Close();
				result = eee.Message;
			}
			return result;
		}

		public static DataSet Results(string startDate,string endDate,string itemClassID,string userID,string ipAddress)
		{
			return null;

		}

		/// <summary>
		/// True only when an account row matches both email and password in the user database.
		/// </summary>
		public static bool UserIsRight(string userName,string pwd)
		{
			bool isRight = true;

			// Only the first '|' field is used here, as a connection string.
			string[] info = Public.usersDbInfo.Split((@"|").ToCharArray());

			SqlConnection conn = new SqlConnection(info[0]);
			SqlDataAdapter da = new SqlDataAdapter("select * from account where email=@userName and password=@pwd",conn);
			da.SelectCommand.Parameters.AddWithValue("@userName",userName ?? "");
			da.SelectCommand.Parameters.AddWithValue("@pwd",pwd ?? "");
			DataSet ds = new DataSet();
			da.Fill(ds,"u");

			if(ds.Tables.Count>0 && ds.Tables[0].Rows.Count>0)
			{
			}
			else
				isRight = false;
			conn.Close();
			ds=null;
			return isRight;
		}

		/// <summary>
		/// Records a (userName, userIP) pair in ESST_MAS_Users only if that exact pair is absent.
		/// Returns "OK" whether or not a row was inserted.
		/// </summary>
		public static string SaveUserIP(string userName,string userIP)
		{
			try
			{
				SqlDataAdapter da = new SqlDataAdapter("select * from ESST_MAS_Users where userName=@userName and userIP=@userIP",Public.conn);
				da.SelectCommand.Parameters.AddWithValue("@userName",userName ?? "");
				da.SelectCommand.Parameters.AddWithValue("@userIP",userIP ?? "");
				DataSet ds = new DataSet();
				// Fill opens and closes Public.conn itself, so it is closed again before the
				// explicit Open for the insert.
				da.Fill(ds);
				if(ds.Tables.Count==1 && ds.Tables[0].Rows.Count==0)
				{
					Public.conn.Open();
					SqlCommand sc = new SqlCommand("insert into ESST_MAS_Users (userName,userIP) values (@userName,@userIP)",Public.conn);
					sc.Parameters.AddWithValue("@userName",userName ?? "");
					sc.Parameters.AddWithValue("@userIP",userIP ?? "");
					sc.ExecuteNonQuery();
					Public.conn.Close();
				}
				ds = null;
				da=null;
				return "OK";
			}
			catch(Exception eee)
			{
				Public.conn.Close();
				return eee.Message;
			}
		}

		/// <summary>
		/// Returns ESST_MAS_Users rows bound to the IP, or all rows when ip is null. Returns null
		/// if the query throws.
		/// </summary>
		public static DataTable UsersForIP(string ip)
		{
			DataTable dt = null;
			try
			{
				string sql = "select * from ESST_MAS_Users";
				if(ip!=null)
					sql = sql + " where userIP=@ip";
				SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
				if(ip!=null)
					da.SelectCommand.Parameters.AddWithValue("@ip",ip);
				DataSet ds = new DataSet();
				da.Fill(ds,"users");
				dt = ds.Tables[0].Copy();
			}
			catch(Exception eee)
			{
            
			}
			return dt;
		}

		/// <summary>
		/// Looks up the account whose email equals userName and returns its name column. Returns an
		/// empty string when none matches; query errors propagate.
		/// </summary>
		public static string GetUserRealName(string userName)
		{
			string realname = "";
			string[] info = Public.usersDbInfo.Split((@"|").ToCharArray());

			SqlConnection conn = new SqlConnection(info[0]);
			SqlDataAdapter da = new SqlDataAdapter("select * from account where email=@userName",conn);
			da.SelectCommand.Parameters.AddWithValue("@userName",userName ?? "");
			DataSet ds = new DataSet();
			da.Fill(ds,"u");

			if(ds.Tables.Count>0 && ds.Tables[0].Rows.Count>0)
			{
				realname = ds.Tables[0].Rows[0]["name"].ToString();
			}
			ds=null;
			return realname;
		}

		/// <summary>
		/// Uses the fifth '|' field of Public.usersDbInfo as the query text, so that setting needs
		/// at least five fields.
		/// </summary>
		public static DataSet GetAllUsers()
		{
			string[] info = Public.usersDbInfo.Split((@"|").ToCharArray());
			SqlConnection conn = new SqlConnection(info[0]);
			conn.Open();
			SqlDataAdapter da = new SqlDataAdapter(info[4],conn);
			DataSet ds = new DataSet();
			try
			{
				da.Fill(ds,"u");
			}
			finally
			{
				conn.Close();
			}
			return ds;
		}

		/// <summary>
		/// Returns the SQL Server clock via GetDate(), round-tripped through a string. Falls back
		/// to the local machine clock on any failure.
		/// </summary>
		public static DateTime GetServerTime()
		{
			DateTime dt = DateTime.Now;
			try
			{
				SqlDataAdapter da = new SqlDataAdapter("select GetDate() as ServerDate",Public.conn);
				DataSet ds = new DataSet();
				da.Fill(ds,"ServerDate");
				dt = Convert.ToDateTime(ds.Tables[0].Rows[0][0].ToString());
			}
			catch(Exception eee)
			{
				return DateTime.Now;
			}
			return dt;
		}

		/// <summary>
		/// Reads startTime, endTime and isMod of the itemID '001' row. Returns null on any error.
		/// </summary>
		public static DataTable GetAlertTime()
		{
			DataTable dt = null;
            
			try
			{
				SqlDataAdapter da = new SqlDataAdapter("select startTime,endTime,isMod from ESST_AlertTime where itemID='001'",Public.conn);
				DataSet ds = new DataSet();
				da.Fill(ds,"ServerDate");
				dt = ds.Tables[0].Copy();
			}
			catch(Exception eee)
			{
				return null;
			}
			return dt;
		}

		public static string UpdateAlertTime(string startTime,string endTime,string isMod)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				// The update has no filter, so it writes the same values to every ESST_AlertTime
				// row.
				SqlCommand sc = new SqlCommand("update ESST_AlertTime set startTime=@startTime,endTime=@endTime,isMod=@isMod",Public.conn);
				sc.Parameters.AddWithValue("@startTime",startTime ?? "");
				sc.Parameters.AddWithValue("@endTime",endTime ?? "");
				sc.Parameters.AddWithValue("@isMod",isMod ?? "");
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Returns the user's current selection by server date: 002 and 003 records for today and
		/// the 001 record for tomorrow.
		/// </summary>
		public static DataTable GetTodaySelected(string userID)
		{
			// Both day strings depend on the culture's date format producing a " 0:00:00" suffix
			// to strip before the explicit times are appended.
			string dayText = GetServerTime().Date.ToString().Replace(" 0:00:00","");
			string nextDayText = GetServerTime().Date.AddDays(1).ToString().Replace(" 0:00:00","");

			// AND binds tighter than OR, so the second branch reads as (class 001 and user and
			// next-day window); both branches stay limited to @userID.
			string sql = "select * from ESST_MAS_Results where ((itemClassID = '002' or itemClassID = '003') and doUserID = @userID and (doDateTime >= '"+dayText+" 0:00:00' and doDateTime <= '"+dayText+" 23:59:59')) or (itemClassID = '001') and doUserID = @userID and (doDateTime >= '"+nextDayText+" 0:00:00' and doDateTime <= '"+nextDayText+" 23:59:59')";
			SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
			da.SelectCommand.Parameters.AddWithValue("@userID",userID ?? "");
			DataSet ds = new DataSet();
			da.Fill(ds,"ServerDate");
			return ds.Tables[0].Copy();
		}

		/// <summary>
		/// Same query as GetTodaySelected, but anchored to the given date instead of the server
		/// clock.
		/// </summary>
		public static DataTable GetDaySelected(string userID,DateTime date)
		{
			string dayText = date.Date.ToString().Replace(" 0:00:00","");
			string nextDayText = date.Date.AddDays(1).ToString().Replace(" 0:00:00","");

			string sql = "select * from ESST_MAS_Results where ((itemClassID = '002' or itemClassID = '003') and doUserID = @userID and (doDateTime >= '"+dayText+" 0:00:00' and doDateTime <= '"+dayText+" 23:59:59')) or (itemClassID = '001') and doUserID = @userID and (doDateTime >= '"+nextDayText+" 0:00:00' and doDateTime <= '"+nextDayText+" 23:59:59')";
			SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
			da.SelectCommand.Parameters.AddWithValue("@userID",userID ?? "");
			DataSet ds = new DataSet();
			da.Fill(ds,"ServerDate");
			return ds.Tables[0].Copy();
		}

		public static DataSet GetSystemInfo()
		{
			string sql = "select * from ESST_SystemInfo";
			SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
			DataSet ds = new DataSet();
			da.Fill(ds,"si");
			return ds;
		}

		/// <summary>
		/// Opens and closes a connection to the user database as a reachability check. Returns "OK"
		/// or the exception message.
		/// </summary>
		public static string CheckUsersDBConn()
		{
			string result = "OK";
			try
			{
				string[] info = Public.usersDbInfo.Split((@"|").ToCharArray());

				SqlConnection conn = new SqlConnection(info[0]);
				conn.Open();
				conn.Close();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			return result;
		}

		/// <summary>
		/// Null or empty arguments drop their filter, so passing both empty lists every user-IP
		/// binding.
		/// </summary>
		public static DataSet UsersIPs(string userID,string userIP)
		{
			string sql = "select * from ESST_MAS_Users where autoID > 0";
			if(userID!=null && userID!="")
				sql = sql + " and userName = @userID";
			if(userIP!=null && userIP!="")
				sql = sql + " and userIP = @userIP";
			SqlDataAdapter da = new SqlDataAdapter(sql,Public.conn);
			if(userID!=null && userID!="")
				da.SelectCommand.Parameters.AddWithValue("@userID",userID);
			if(userIP!=null && userIP!="")
				da.SelectCommand.Parameters.AddWithValue("@userIP",userIP);
			DataSet ds = new DataSet();
			da.Fill(ds,"USERs");
			return ds;
		}

		/// <summary>
		/// autoID is bound as a string, and the server converts it for the comparison; errors come
		/// back as text.
		/// </summary>
		public static string DelUserIp(string autoID)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				SqlCommand sc = new SqlCommand("delete from ESST_MAS_Users where autoID = @autoID",Public.conn);
				sc.Parameters.AddWithValue("@autoID",autoID ?? "");
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Sets isAdmin for one binding row by autoID. CheckUserIsAdmin tests for isAdmin = 1.
		/// </summary>
		public static string UpdateUserAdmin(string autoID,string isAdmin)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				SqlCommand sc = new SqlCommand("update ESST_MAS_Users set isAdmin=@isAdmin where autoID = @autoID",Public.conn);
				sc.Parameters.AddWithValue("@isAdmin",isAdmin ?? "");
				sc.Parameters.AddWithValue("@autoID",autoID ?? "");
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// True when any ESST_MAS_Users row for this username has isAdmin = 1, whichever IP it is
		/// bound to.
		/// </summary>
		public static bool CheckUserIsAdmin(string userID)
		{
			bool isAdmin = false;
			
			SqlDataAdapter da = new SqlDataAdapter("select * from ESST_MAS_USERS where username=@userID and isAdmin=1",Public.conn);
			da.SelectCommand.Parameters.AddWithValue("@userID",userID ?? "");
			DataSet ds = new DataSet();
			da.Fill(ds,"User");
			if(ds.Tables[0].Rows.Count>0)
				isAdmin = true;
			ds=null;
			return isAdmin;

		}

		/// <summary>
		/// Returns the stored rule code string for the user, or null when there is no row or the
		/// value is empty. Query failures are rethrown with a Chinese prefix.
		/// </summary>
		public static string GetAdminRuleCode(string userID)
		{
			string ruleCode = null;
			try
			{
				SqlDataAdapter da = new SqlDataAdapter("select * from ESST_RuleCodes where userName=@userID",Public.conn);
				da.SelectCommand.Parameters.AddWithValue("@userID",userID ?? "");
				DataSet ds = new DataSet();
				da.Fill(ds,"User");
				if(ds.Tables[0].Rows.Count>0)
				{
					ruleCode = ds.Tables[0].Rows[0]["ruleCodes"].ToString();
					if(ruleCode=="")ruleCode = null;
				}
				ds=null;
			}
			catch(Exception eee)
			{
				throw new Exception("无法获取管理员权限代码，操作不能继续！\n\n系统异常信息为："+eee.Message);
			}
			return ruleCode;
		}

		/// <summary>
		/// Replaces the user's rule codes by delete then insert. If the insert fails, the delete
		/// stays done and the error text is returned.
		/// </summary>
		public static string UpdateAdminRuleCode(string userName,string rcs)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				SqlCommand sc = new SqlCommand("delete from ESST_RuleCodes where userName = @userName",Public.conn);
				sc.Parameters.AddWithValue("@userName",userName ?? "");
				sc.ExecuteNonQuery();
				
				sc = new SqlCommand("insert into ESST_RuleCodes (userName,ruleCodes) values (@userName,@rcs)",Public.conn);
				sc.Parameters.AddWithValue("@userName",userName ?? "");
				sc.Parameters.AddWithValue("@rcs",rcs.Replace("'","'"));
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Removes the user's rule code row, after which GetAdminRuleCode returns null.
		/// </summary>
		public static string DeleteAdminRuleCode(string userName)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				SqlCommand sc = new SqlCommand("delete from ESST_RuleCodes where userName = @userName",Public.conn);
				sc.Parameters.AddWithValue("@userName",userName ?? "");
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Logs an edit with both account names and their real names, each resolved through
		/// GetUserRealName while Public.conn is open.
		/// </summary>
		public static string SaveEditLog(string doDate,string results,string userName,string doUserName)
		{
			string result = "OK";
			Public.conn.Open();
			try
			{
				SqlCommand sc = new SqlCommand("insert into ESST_MAS_EditLog (doDate,results,userName,realName,doUserName,doRealName) values (@doDate,@results,@userName,@realName,@doUserName,@doRealName)",Public.conn);
				sc.Parameters.AddWithValue("@doDate",doDate ?? "");
				sc.Parameters.AddWithValue("@results",results ?? "");
				sc.Parameters.AddWithValue("@userName",userName ?? "");
				sc.Parameters.AddWithValue("@realName",GetUserRealName(userName));
				sc.Parameters.AddWithValue("@doUserName",doUserName ?? "");
				sc.Parameters.AddWithValue("@doRealName",GetUserRealName(doUserName));
				sc.ExecuteNonQuery();
			}
			catch(Exception eee)
			{
				result = eee.Message;
			}
			finally
			{
				Public.conn.Close();
			}
			return result;
		}

		/// <summary>
		/// Looks for the newest edit log of the user on the given day. When found, the first slot
		/// becomes "doUserName(doRealName)" of the editor; otherwise it returns null.
		/// </summary>
		public static string[] GetLastEditLog(string userName,string doDate)
		{
			string[] result = null;

			SqlDataAdapter da = new SqlDataAdapter("select top 1 * from ESST_MAS_EditLog where userName = @userName and doDate > = @dayStart and doDate <= @dayEnd order by doDate desc",Public.conn);
			da.SelectCommand.Parameters.AddWithValue("@userName",userName ?? "");
			da.SelectCommand.Parameters.AddWithValue("@dayStart",doDate+" 0:00:00");
			da.SelectCommand.Parameters.AddWithValue("@dayEnd",doDate+" 23:59:59");
			DataSet ds = new DataSet();
			da.Fill(ds,"el");
			if(ds.Tables[0].Rows.Count==1)
			{
				result = new string[2];
				result[0]=ds.Tables[0].Rows[0]["doUserName"].ToString()+"("+ds.Tables[0].Rows[0]["doRealName"].ToString()+")";

			}
			return result;
		}
	}
}
