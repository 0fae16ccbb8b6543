/*
 * Builds, saves and loads the single-row configuration table as XML through a DataSet. ConfigTable
 * creates the default row. SaveDataTableToXML deletes any existing file before writing a copy. The
 * readers return null instead of throwing when the file is missing or unparsable, or when it holds
 * other than one table.
 */
using System;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;


namespace UpdateEr
{
	public class XmlTableStore
	{
		public XmlTableStore()
		{
			
		}
		//生成配置信息表格
		public static DataTable ConfigTable()
		{
			DataTable dt=new DataTable("SystemConfig");
			DataColumn[] columns  = new DataColumn[]   
			{
				new    DataColumn( "SystemName",Type.GetType("System.String"))
				,new   DataColumn( "SqlServer",Type.GetType("System.String"))
				,new   DataColumn( "SqlUser",Type.GetType("System.String")) 
				,new   DataColumn( "SqlPWD",Type.GetType("System.String"))
				,new   DataColumn( "LastUser",Type.GetType("System.String"))
				,new   DataColumn( "LastUserID",Type.GetType("System.String"))
				,new   DataColumn( "LastUserPWD",Type.GetType("System.String"))
				,new   DataColumn( "LastUserIP",Type.GetType("System.String"))
				,new   DataColumn( "AutoLogin",Type.GetType("System.String"))
				,new   DataColumn( "SoftVer",Type.GetType("System.String"))
			};
			foreach (DataColumn dc in columns)
			{
				dt.Columns.Add(dc);
			}
			//给表格添加一行
			DataRow dr=dt.NewRow();
			dr["SystemName"]="消防支队食堂就餐提醒系统";
			dr["SqlServer"]="";//服务器名      
			dr["SqlUser"]="";//账号
			// DataRow lookup falls back to a case-insensitive column match, so "SqlPwd" and
			// "autoLogin" fill the SqlPWD and AutoLogin columns.
			dr["SqlPwd"]="";//密码
			dr["LastUser"]="";//上次登录用户名
			dr["LastUserID"]="";//上次登录用户id
			dr["LastUserIP"]="";//上次登录IP
			dr["LastUserPWD"]="";//上次登录用户密码
			dr["autoLogin"]="0";//是否自动登录
			dr["SoftVer"]="";//软件版本
			dt.Rows.Add(dr);
			return dt;
		}

		public static void SaveDataTableToXML(DataTable table,string path)//保存datatable进入xml
		{ 
			if(File.Exists(path))
				File.Delete(path);
			DataSet ds=new DataSet();
			// Copy is needed because a DataTable that already belongs to another DataSet cannot be
			// added to this one.
			ds.Tables.Add(table.Copy());
			
			CreateXmlFile(ds,path);  
		} 

		// create xml by dataset
		public static  void CreateXmlFile(DataSet ds,string path)
		{ 
			StreamWriter sw = null;
			try
			{ 
				sw = new StreamWriter(path);  
				ds.WriteXml(sw);  
				sw.Close();  
			}  
			catch 
			{ 
				if (sw != null)
					sw.Close();         
				// The exception reaches the caller, and the previous file, already deleted by
				// SaveDataTableToXML, is not restored.
				throw;
			}
			finally
			{
				if (sw != null)           
					sw.Close();
			}
		}

		/// <summary>
		/// read xml file to datatable
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public static  DataTable ReadDataTaBleFromXML(string path)
		{                      
			if(File.Exists(path))
			{
				DataSet ds=ReadXmlFile(path);
				if(ds!=null && ds.Tables.Count==1)
					return ReadXmlFile(path).Tables[0];                
				else
					return null;
			}
			else
				return null;
		}
		/// <summary>
		/// Read xml file to dataset
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public static  DataSet ReadXmlFile(string path)
		{
			try
			{
				DataSet ds = new DataSet();
				XmlReaderSettings settings = new XmlReaderSettings();
				// DTD processing is refused and no resolver is set, so the reader loads no DTDs or
				// external entities.
				settings.DtdProcessing = DtdProcessing.Prohibit;
				settings.XmlResolver = null;
				using(XmlReader reader = XmlReader.Create(path, settings))
				{
					ds.ReadXml(reader);
				}
				return ds;
			}
			catch(System.Exception )
			{
				// Any read or parse failure yields null, which ReadDataTaBleFromXML treats the
				// same as a missing file.
				return null;
			}

		}
	}

}
