/*
 * Holds static state that other classes read and write directly: the config table and its path,
 * the current user and permission codes, and a connection string. It also holds helpers for a
 * connection test, a letter-code generator, DES string encoding with a fixed IV, a days-in-month
 * lookup, a permission check and DataGrid column sizing. Values depend on call order. For example,
 * configFile becomes a full path only after the updater form's constructor runs.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
namespace UpdateEr
{
	/// <summary>
	/// 其它一些公用设置
	/// </summary>
	public class Public
	{
		public static NotifyIcon notifyIcon1 =null;
		public static string systemName=null;
		public static DataTable configXml=null;
		public static string configFile="System.Config";
				
		public static string usersDbInfo="";
		public static string currentUserID="";
		public static string currentUserName="";
		public static string AlertTime="1900-0-0 0:00:00";
		public static DateTime startTime=Convert.ToDateTime("1900-1-1 0:00:00");
		public static DateTime endTime=Convert.ToDateTime("1900-1-1 0:00:00");
		public static bool alertingIsMod=true;
		public static bool todayIsAlert=false;
		//预定义权限
		public static string[] ruleCodes=new string[]{"R_001","R_002","R_003","R_004","R_005","R_006"};
		public static string[] ruleCodeNames=new string[]{"查看就餐数据","设置管理员及权限","查看用户","提醒时间设置","注册用户/IP到服务器","修改用户就餐数据"};

		//当前用户权限
		public static string currentRCS=null;
		
		#region 数据库连接
		public static SqlConnection conn =null;
		public static string connStr="";
		/// <summary>
		/// connStr is assigned before the arguments are checked, and it is assigned even when they
		/// are rejected. All three arguments must be non-blank after Trim. Opening and closing a
		/// connection only tests the settings, so conn is left closed.
		/// </summary>
		public static void Conn(string sqlServer,string sqlUser,string sqlPwd)
		{
			connStr="Data Source="+ sqlServer.Trim() +";Initial Catalog=MessAlert;User Id=" + sqlUser.Trim()+ ";Password=" +sqlPwd.Trim() +";";
			if(!sqlServer.Trim().Equals("") && !sqlUser.Trim().Equals("") && !sqlPwd.Trim().Equals("")){
				try
				{
					conn =new SqlConnection(connStr);
					conn.Open();
					conn.Close();
				}
				catch(System.Exception ex)
				{
					// Only the message text is passed on, not the original exception type.
					throw new Exception(ex.Message);
				}
			}
			else
				throw new Exception("服务器连接参数设置不正确");
		}
		#endregion
		public Public()
		{
			
		}
			/// <summary>
			/// Turns a string into capital letters: one letter per input character, preceded by
			/// padding letters up to a total of 12. For "AB", the character sum 131 is doubled to
			/// 262. The first loop yields "CO" (262%26=2, then 196%26=14). The padding loop starts
			/// at 393 and yields "DUMCWIKGOY", giving "DUMCWIKGOYCO".
			/// </summary>
			public static string AddSec(string M_Info)
			{
				int n;
				int sum,m;
				int M_InfoLen,m2;
				string M_Code1,M_Code2;
				M_Code1="";
				M_Code2="";
				sum=0;
				n=0;
				M_InfoLen=M_Info.Length;
				if (M_InfoLen==0)
					return "";
				else
				{
					for (n=0;n<M_InfoLen;n++)
					{
						sum=sum+Convert.ToChar (M_Info.Substring(M_InfoLen-n-1,1).ToString());
					}
					sum=sum*2;
					// Each step subtracts one character code from a sum that began at twice the
					// total. The sum therefore stays at least the total, so m stays within 0..25
					// and each letter is A to Z.
					for (n=0;n<M_InfoLen;n++)
					{
						m=sum%26;
						sum=sum-Convert.ToChar (M_Info.Substring(M_InfoLen-n-1,1).ToString());
						M_Code1=M_Code1+Convert.ToChar(65+m);
					}

					// An input of 12 or more characters makes m2 zero or negative, so no padding
					// is added.
					m2=12-M_InfoLen;
					sum=sum*3;
					for (n=0;n<m2;n++)
					{
						m=sum%26;
						sum=sum-m*3;
						M_Code2=M_Code2+Convert.ToChar(65+m);
					} 
					return M_Code2+M_Code1; //加密后的结果

				}

			}


			#region 字符加密处理
			public static string DeCode(string keyChr,string strText)
			{
				byte[] byKey = new byte[0];
				byte[] IV = {0x12, 0x34, 0x56, 0x78, 0x90, 0xab, 0xcd, 0xef};
				byte[] inputByteArray=new byte[strText.Length];
				try 
				{
					// The DES key is the first 8 characters of keyChr as UTF-8. A shorter key
					// makes Substring throw, and non-ASCII characters give more than 8 bytes,
					// which DES rejects.
					byKey = System.Text.ASCIIEncoding.UTF8.GetBytes( keyChr.Substring( 0, 8 ) );
					DESCryptoServiceProvider des = new DESCryptoServiceProvider();
					inputByteArray = Convert.FromBase64String( strText );
					MemoryStream ms = new MemoryStream();
					CryptoStream cs = new CryptoStream( ms, des.CreateDecryptor( byKey, IV ), CryptoStreamMode.Write );
					cs.Write( inputByteArray, 0, inputByteArray.Length );
					cs.FlushFinalBlock();
					Encoding encoding = Encoding.UTF8;
					return encoding.GetString( ms.ToArray() );
				}
				catch (System.Exception error) 
				{
					// On any failure the exception message is returned in place of the decoded
					// text, so callers receive a string either way.
					return error.Message;
				}
			}

			public static string Encode(string keyChr,string strText)
			{
				byte[] byKey= new byte[0]; 
				byte[] IV = {0x12, 0x34, 0x56, 0x78, 0x90, 0xab, 0xcd, 0xef};
				try 
				{
					byKey = System.Text.ASCIIEncoding.UTF8.GetBytes( keyChr.Substring( 0, 8 ) );
					DESCryptoServiceProvider des = new DESCryptoServiceProvider();
					byte[] inputByteArray = Encoding.UTF8.GetBytes( strText );
					MemoryStream ms = new MemoryStream();
					CryptoStream cs = new CryptoStream( ms, des.CreateEncryptor( byKey, IV ), CryptoStreamMode.Write );
					cs.Write( inputByteArray, 0, inputByteArray.Length );
					cs.FlushFinalBlock();
					return Convert.ToBase64String( ms.ToArray() );
				}
				catch (System.Exception error) 
				{
					return error.Message;
				}
			}
			#endregion
		/// <summary>
		/// 取得当月最后一天
		/// </summary>
		/// <param name="month"></param>
		/// <returns></returns>
			public static string GetMonthEndDay(string month)
			{
				// Maps "1" through "12" to indices 0..11 for the switch. Any other text, such as
				// "01" or "13", and null or empty input all give "30".
				Hashtable htMonthName = new Hashtable(26, (float)0.5);
					htMonthName.Add("1", 0);
					htMonthName.Add("2", 1);
					htMonthName.Add("3", 2);
					htMonthName.Add("4", 3);
					htMonthName.Add("5", 4);
					htMonthName.Add("6", 5);
					htMonthName.Add("7", 6);
					htMonthName.Add("8", 7);
					htMonthName.Add("9", 8);
					htMonthName.Add("10", 9);
					htMonthName.Add("11", 10);
					htMonthName.Add("12", 11);
					if(month!=null && !month.Equals("")){
						if(htMonthName[month]!=null)
						{
							switch ((int)htMonthName[month])
							{
								case 0:
									return "31";
								case 1:
									// February uses the current system year rather than a
									// passed-in one, and counts every year divisible by 4 as a
									// leap year.
									int year=System.DateTime.Now.Year;
									if(year%4==0)
										return "29";
									else
										return "28";
								case 2:
									return "31";
								case 3:
									return "30";
								case 4:
									return "31";
								case 5:
									return "30";
								case 6:
									return "31";
								case 7:
									return "31";
								case 8:
									return "30";
								case 9:
									return "31";
								case 10:
									return "30";
								case 11:
									return "31";
							}
						}
						return "30";
					}
					else
						return "30";
			}
		/// <summary>
		/// 校验当前用户是否具中制定权限
		/// </summary>
		/// <param name="rc"></param>
		/// <returns></returns>
		public static bool CheckIsRule(string rc)
			{
				// currentRCS must be set before this is called. A code matches when it is found in
				// currentRCS at any position after the first character, or when currentRCS is
				// exactly "CLIENT".
				if((currentRCS.IndexOf(rc)>0) || currentRCS=="CLIENT")
					return true;
				else
					return false;
			}
			/// <summary>
			/// 调整DataGrid的列宽
			/// </summary>
			/// <param name="dataGrid">要调整的DataGrid实例</param>
			/// <param name="nRowsToScan">指定要计算的记录数</param>
			/// <param name="_dataTable">绑定DataGrid的datatable</param> 
			/// <param name="hideColumn">隐藏列名称</param>
		public static void SizeColumnsToContent( DataGrid dataGrid, int nRowsToScan,DataTable _dataTable,string[] hideColumn)
		{
				// Sets each column's width to the widest of its header and its first nRowsToScan
				// values, measured in the grid's font, plus 4. Passing -1 scans every row. Columns
				// named in hideColumn get width 0, and every column is read-only.
				Graphics g = dataGrid.CreateGraphics();
				DataTable dt=_dataTable;    //dt是dataGrid的（即绑datatable，即FILL的那个数据集DATASET）中的第一个表
				DataGridTableStyle myTableStyle = null;
				// With no style yet, a new style is built and mapped to the table name. Otherwise
				// the first existing style is reused with its columns cleared, so repeated calls
				// do not stack duplicate columns.
				if(dataGrid.TableStyles.Count==0)
				{
					myTableStyle = new DataGridTableStyle();
					dataGrid.TableStyles.Clear();
					myTableStyle.MappingName = dt.TableName;
					myTableStyle.AlternatingBackColor=Color.FromArgb(224,226,228);
					myTableStyle.BackColor=Color.White;
				}
				else
				{
					myTableStyle=dataGrid.TableStyles[0];
					myTableStyle.GridColumnStyles.Clear();
				}
				myTableStyle.PreferredRowHeight = 22;
				try
				{
					if ( -1 == nRowsToScan )
						nRowsToScan = dt.Rows.Count;
					else
						nRowsToScan = Math.Min(nRowsToScan,dt.Rows.Count);    
            
					for( int i = 0; i < dt.Columns.Count;i++)
					{
						DataColumn dataColumn = dt.Columns[i];
						DataGridTextBoxColumn dataGridTextBoxColumn = new DataGridTextBoxColumn();
						dataGridTextBoxColumn.TextBox.Enabled=true;
						dataGridTextBoxColumn.HeaderText = dataColumn.ColumnName; 
						dataGridTextBoxColumn.MappingName = dataColumn.ColumnName;
						dataGridTextBoxColumn.NullText = ""; 
						int width = (int)g.MeasureString(dataGridTextBoxColumn.HeaderText, dataGrid.Font).Width; 
						for(int j = 0; j < nRowsToScan; j++)
						{
							DataRow dr=dt.Rows[j];
							// DBNull is not null and its ToString gives "", so empty cells measure
							// as nothing wider than the header.
							if(dr[dataColumn.ColumnName]!=null)
							{
								int nColumnWidth = (int)g.MeasureString(dr.ItemArray[i].ToString(), dataGrid.Font).Width;
								width = Math.Max(width, nColumnWidth);  //*automaticldy set greater width
							}
						}
						
						//隐藏id列
						bool isHide=false;
						if(hideColumn!=null)
						{
							for(int k=0;k<hideColumn.Length;k++){
								if(hideColumn[k].Equals(dataColumn.ColumnName))
									isHide=true;
							}
						}
						
						//pad extra space because of header is bold
						if(isHide)
							dataGridTextBoxColumn.Width = 0;
						else
							dataGridTextBoxColumn.Width = width +4 ;
						dataGridTextBoxColumn.ReadOnly=true;
						//增加每行的光标
						dataGridTextBoxColumn.TextBox.Cursor=System.Windows.Forms.Cursors.Hand;
						dataGridTextBoxColumn.TextBox.BackColor=Color.White;
						myTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn);
					} 
					if(!dataGrid.TableStyles.Contains(myTableStyle))
						dataGrid.TableStyles.Add(myTableStyle);
				}
				catch(Exception error)
				{
					// Errors are shown in a message box rather than thrown, and the finally block
					// still disposes the Graphics object.
					MessageBox.Show(error.Message);
				}
				finally
				{
					g.Dispose();
				}
		}
	}
}	
