/*
 * The main window. On Load it asks the server for its date, fetches that day's records from
 * 0:00:00 to 23:59:59, sizes the grid's columns to them and binds the table. The button previews
 * that same table as a report. It relies on the settings and names that Program.Start puts into
 * Public.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using UpdateEr;

namespace QUATEVIO
{
	/// <summary>
	/// 主窗口：显示服务器当天的就餐记录
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.DataGrid dataGrid1;
		private System.Windows.Forms.Button buttonPreview;

		public MainForm()
		{
			this.dataGrid1 = new System.Windows.Forms.DataGrid();
			this.dataGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGrid1.ReadOnly = true;
			this.ClientSize = new System.Drawing.Size(640, 400);
			this.buttonPreview = new System.Windows.Forms.Button();
			this.buttonPreview.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.buttonPreview.Text = "打印预览";
			this.buttonPreview.Click += new System.EventHandler(this.buttonPreview_Click);
			this.Controls.Add(this.dataGrid1);
			this.Controls.Add(this.buttonPreview);
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = Public.systemName;
			this.Load += new System.EventHandler(this.MainForm_Load);
		}

		private void MainForm_Load(object sender, System.EventArgs e)
		{
			// Removing ' 0:00:00' from the printed midnight leaves the day alone, which holds only
			// under a culture that prints midnight that way.
			string day = DBConn.GetServerTime().Date.ToString().Replace(" 0:00:00","");
			DataTable dt = DBConn.TodayItem(day+" 0:00:00",day+" 23:59:59");
			Public.SizeColumnsToContent(dataGrid1,-1,dt,null);
			dataGrid1.DataSource = dt;
		}

		//预览当天的就餐记录
		private void buttonPreview_Click(object sender, System.EventArgs e)
		{
			new ReportLibrary.ReportDocument((DataTable)dataGrid1.DataSource).PrintPreview();
		}
	}
}
