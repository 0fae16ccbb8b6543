/*
 * Shows a small startup window, then on a worker thread fetches a comma-separated file list from
 * the update server, downloads each file into the startup folder, starts another executable from
 * that folder and exits. The constructor starts a timer whose first tick launches the thread, so
 * the form can paint before the network call blocks. If the list cannot be fetched, the other
 * executable is started unchanged. If a download fails, the user is pointed to a manual archive
 * download instead.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace UpdateEr
{
	public class AppUpdate : System.Windows.Forms.Form
	{
		
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Timer timer;
		private System.Windows.Forms.Label label1;
		private System.ComponentModel.IContainer components;
		string configFile=Application.StartupPath+"\\System.Config";
		public AppUpdate()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();

			timer.Start();
			// Public.configFile is shared static state, so each construction prefixes it with the
			// startup folder again.
			Public.configFile=Application.StartupPath+"\\"+Public.configFile;
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 应用程序的主入口点。
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new AppUpdate());
		}
		/// <summary>
		/// Runs on the worker thread started by timer_Tick, so changes to label2 go through Invoke.
		/// The server address comes from the UpdateServer app setting, with a built-in fallback,
		/// and the response is decoded as GB2312.
		/// </summary>
		private void loadFile(){
		
			string strUpdateList = "";
			string IP = System.Configuration.ConfigurationManager.AppSettings["UpdateServer"] ?? "203.0.113.10";
			string host = "http://" + IP +"/AMS/ClientFiles/";
			try
			{
				System.Net.WebRequest request=System.Net.WebRequest.Create("http://" + IP +"/AMS/AdminUpdate.htm");
				System.Net.WebResponse response=request.GetResponse();
                
				// Gets the Stream used to read the body of the response from the server.
				Stream datastream=response.GetResponseStream();
				StreamReader reader=new StreamReader(datastream,System.Text.Encoding.GetEncoding("GB2312"));
				 
				strUpdateList=reader.ReadToEnd();
				 
				reader.Close();
			}
			catch(Exception exp) 
			{
				MessageBox.Show("升级检查时遇到错误，请关闭窗口重试。\n\n错误信息：" + exp.Message);
				Process p=new Process();
				p.StartInfo.FileName=Path.Combine(Application.StartupPath,"QUATEVIO.exe");
				p.Start();
				Application.Exit();
				return;
			}

			// The response is expected to hold a bracketed header, one separator character, the
			// comma list and one trailing character. For example, "[1.2] a.dll,b.dll;" yields
			// "1.2" from inside the brackets and "a.dll,b.dll" once the separator and last
			// character are dropped.
			int verIndex=strUpdateList.IndexOf("]");
			string version=strUpdateList.Substring(1,verIndex-1);
				
			string fileList=strUpdateList.Substring(verIndex+2,strUpdateList.Length-1-verIndex-2);
			string[] split = fileList.Split(new Char [] {','});
			try
			{

				for(int i=0;i<split.Length;i++){
					string curFileName=split[i];
					this.Invoke((MethodInvoker)delegate { this.label2.Text="正在更新："+ curFileName ; });
					// Empty entries, such as those from ",,", and any entry named UPDATE.EXE in
					// any letter case are not downloaded.
					if(curFileName!="" && !curFileName.ToUpper().Equals("UPDATE.EXE")){
						string url = host + "/" + split[i];
						WebClient client = new WebClient();
						// DownloadFile overwrites an existing file. The first failure jumps to the
						// manual-download message, so files downloaded before it stay replaced.
						client.DownloadFile(url, GetLocalPath(curFileName));
					}
				}
				Process p=new Process();
				p.StartInfo.FileName=Path.Combine(Application.StartupPath,"QUATEVIO.exe");
				p.Start();

			}catch(Exception exp){
				
				string updateFileURL= host + "ClientUpdate.rar";

				if(MessageBox.Show("下载升级文件时出错，请退出系统并手动下载升级文件！\r\n\r\n升级方法：\r\n1、下载压缩文件：" +
					updateFileURL + "；\r\n2、将文件解压缩到：" + Application.StartupPath + 
					"\\；\r\n3、重启软件。\r\n\r\n------------------------------------------\r\n错误信息："+
					exp.Message ,"下载升级文件出错，请手动下载升级文件！")== DialogResult.OK){

					Process p=new Process();
					p.StartInfo.FileName = "iexplore.exe";
					p.StartInfo.Arguments = updateFileURL;
					p.Start();
				}

			}

			Application.Exit();
		}
		/// <summary>
		/// Resolves a listed name against the startup folder and throws IOException if the result
		/// lands outside it. For example, "..\x.dll" resolves to the parent folder and is rejected,
		/// which sends loadFile to its manual-download message.
		/// </summary>
		private static string GetLocalPath(string fileName)
		{
			string baseDir = Path.GetFullPath(Application.StartupPath);
			// The trailing separator stops a sibling folder such as "App2" from passing the prefix
			// test when the base is "App".
			if(!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
				baseDir += Path.DirectorySeparatorChar;
			string fullPath = Path.GetFullPath(Path.Combine(baseDir, fileName));
			if(!fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase))
				throw new IOException("升级文件路径无效：" + fileName);
			return fullPath;
		}
		/// <summary>
		/// Returns the text after the last '/', so "a/b/c.dll" gives "c.dll". A string with no '/',
		/// or whose first '/' is at index 0, gives "".
		/// </summary>
		private string GetFileName(string urlStr)
		{
			if(urlStr.IndexOf("/")>0)
			{
				string[] urlSplits=urlStr.Split(new Char [] {'/'});
				return  urlSplits[urlSplits.Length-1];//获取下载的文件名
			}
			else
				return "";
		}
		/// <summary> 
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AppUpdate));
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.label2 = new System.Windows.Forms.Label();
			this.timer = new System.Windows.Forms.Timer(this.components);
			this.label1 = new System.Windows.Forms.Label();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.groupBox1.Location = new System.Drawing.Point(8, 0);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(464, 40);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 16);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(440, 16);
			this.label2.TabIndex = 3;
			this.label2.Text = "准备升级中....";
			// 
			// timer
			// 
			this.timer.Interval = 30;
			this.timer.Tick += new System.EventHandler(this.timer_Tick);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 48);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(288, 16);
			this.label1.TabIndex = 1;
			this.label1.Text = "注意：升级过程中千万不能关闭窗口";
			// 
			// AppUpdate
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(480, 72);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.groupBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "AppUpdate";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "系统升级....";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.AppUpdate_Closing);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void timer_Tick(object sender, System.EventArgs e)
		{
			timer.Stop();
			// Stopping the timer first means the 30 ms tick fires once, so only one worker thread
			// runs loadFile.
			System.Threading.Thread thr=new System.Threading.Thread(new ThreadStart(loadFile));
			thr.Start();
		}
		/// <summary>
		/// Public.configXml must already hold at least one row, because SoftVer is written into row
		/// 0 before the table is saved to Public.configFile.
		/// </summary>
		private void SaveUpdateSer(string softVer)
		{
			Public.configXml.Rows[0]["SoftVer"]=softVer;
			XmlTableStore.SaveDataTableToXML(Public.configXml,Public.configFile);
		}
		private void AppUpdate_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
		}
	}
}
