/*
 * Reads the config file beside the executable into Public and checks the database. Only on success
 * does it read the system name and users database details and run the main window; otherwise it
 * shows a message and ends.
 */
using System;
using System.IO;
using System.Windows.Forms;
using UpdateEr;

namespace QUATEVIO
{
	public class Program
	{
		/// <summary>
		/// 应用程序的主入口点。
		/// </summary>
		[STAThread]
		static void Main()
		{
			if(Start(Application.StartupPath))
				Application.Run(new MainForm());
		}

		//读取系统设置，检查数据库连接，取得用户数据库信息
		internal static bool Start(string folder)
		{
			Public.configXml = XmlTableStore.ReadDataTaBleFromXML(Path.Combine(folder,Public.configFile));
			if(!DBConn.DbIsAvailable())
			{
				MessageBox.Show("无法连接数据库服务器，请检查系统设置（"+Public.configFile+"）！");
				return false;
			}
			Public.systemName = Public.configXml.Rows[0]["SystemName"].ToString();
			Public.usersDbInfo = DBConn.GetSystemInfo().Tables[0].Rows[0]["usersDbInfo"].ToString();
			return true;
		}
	}
}
