/*
 * Edits the settings row of ProjMoneyFlowPrefeeSet: three yearly percentages, a recovery-start
 * percentage, and a per-year or batch payment mode. On load, the first row of the table is copied
 * into the text boxes and radio buttons through the project module. On OK the entries are checked,
 * and only the red label for the first broken rule is shown. If all checks pass, the values are
 * written back with an update statement and the dialog closes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using VbLibrary.DataLayer;
using VbLibrary;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// dlgEngPreSet 的摘要说明。
	/// </summary>
	public class dlgEngPreSet : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox V1;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox V2;
		private System.Windows.Forms.TextBox V3;
		private System.Windows.Forms.TextBox V4;
		/// <summary>
		/// Project module that runs both the load query and the update.
		/// </summary>
		private ZalbeRex.PrjModule _theModule;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Button btnok;
		private System.Windows.Forms.Button btncancel;
		private System.Windows.Forms.RadioButton rYear;
		private System.Windows.Forms.RadioButton rBatch;
		private System.Windows.Forms.Label l1;
		private System.Windows.Forms.Label l2;
		private System.Windows.Forms.Label l3;
		private System.Windows.Forms.Label l4;
		private System.Windows.Forms.Label lblshowError;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public dlgEngPreSet(ZalbeRex.PrjModule theModule)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			_theModule = theModule; 
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.V1 = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.V2 = new System.Windows.Forms.TextBox();
			this.V3 = new System.Windows.Forms.TextBox();
			this.V4 = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.rYear = new System.Windows.Forms.RadioButton();
			this.rBatch = new System.Windows.Forms.RadioButton();
			this.btnok = new System.Windows.Forms.Button();
			this.btncancel = new System.Windows.Forms.Button();
			this.lblshowError = new System.Windows.Forms.Label();
			this.l1 = new System.Windows.Forms.Label();
			this.l2 = new System.Windows.Forms.Label();
			this.l3 = new System.Windows.Forms.Label();
			this.l4 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// V1
			// 
			this.V1.Location = new System.Drawing.Point(184, 48);
			this.V1.Name = "V1";
			this.V1.Size = new System.Drawing.Size(144, 21);
			this.V1.TabIndex = 1;
			this.V1.Text = "";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(32, 128);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(144, 23);
			this.label4.TabIndex = 2;
			this.label4.Text = "(4)扣回起点比例";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(32, 104);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(152, 23);
			this.label2.TabIndex = 1;
			this.label2.Text = "(3)预付款第3年比例";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(32, 56);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(120, 23);
			this.label1.TabIndex = 0;
			this.label1.Text = "(1)预付款第1年比例";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(32, 80);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(120, 23);
			this.label3.TabIndex = 1;
			this.label3.Text = "(2)预付款第2年比例";
			// 
			// V2
			// 
			this.V2.Location = new System.Drawing.Point(184, 72);
			this.V2.Name = "V2";
			this.V2.Size = new System.Drawing.Size(144, 21);
			this.V2.TabIndex = 2;
			this.V2.Text = "";
			// 
			// V3
			// 
			this.V3.Location = new System.Drawing.Point(184, 96);
			this.V3.Name = "V3";
			this.V3.Size = new System.Drawing.Size(144, 21);
			this.V3.TabIndex = 3;
			this.V3.Text = "";
			// 
			// V4
			// 
			this.V4.Location = new System.Drawing.Point(184, 120);
			this.V4.Name = "V4";
			this.V4.Size = new System.Drawing.Size(144, 21);
			this.V4.TabIndex = 4;
			this.V4.Text = "";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(48, 216);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(240, 24);
			this.label5.TabIndex = 5;
			this.label5.Text = "预付款总体比例及扣回比例在表格中设置";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(24, 160);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(352, 24);
			this.label6.TabIndex = 5;
			this.label6.Text = "注：参数(1)+(2)+(3)应等于100%，默认安排在1，2年，各50%。";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(48, 192);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(232, 22);
			this.label7.TabIndex = 5;
			this.label7.Text = "参数(4)默认比例30%";
			// 
			// rYear
			// 
			this.rYear.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rYear.Location = new System.Drawing.Point(152, 16);
			this.rYear.Name = "rYear";
			this.rYear.TabIndex = 6;
			this.rYear.Text = "逐年支付";
			// 
			// rBatch
			// 
			this.rBatch.Checked = true;
			this.rBatch.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.rBatch.Location = new System.Drawing.Point(40, 16);
			this.rBatch.Name = "rBatch";
			this.rBatch.TabIndex = 6;
			this.rBatch.TabStop = true;
			this.rBatch.Text = "分批支付";
			// 
			// btnok
			// 
			this.btnok.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnok.Location = new System.Drawing.Point(408, 160);
			this.btnok.Name = "btnok";
			this.btnok.Size = new System.Drawing.Size(96, 23);
			this.btnok.TabIndex = 7;
			this.btnok.Text = "确定";
			this.btnok.Click += new System.EventHandler(this.btnok_Click);
			// 
			// btncancel
			// 
			this.btncancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btncancel.Location = new System.Drawing.Point(408, 192);
			this.btncancel.Name = "btncancel";
			this.btncancel.Size = new System.Drawing.Size(96, 23);
			this.btncancel.TabIndex = 7;
			this.btncancel.Text = "取消";
			this.btncancel.Click += new System.EventHandler(this.btncancel_Click);
			// 
			// lblshowError
			// 
			this.lblshowError.ForeColor = System.Drawing.Color.Red;
			this.lblshowError.Location = new System.Drawing.Point(416, 72);
			this.lblshowError.Name = "lblshowError";
			this.lblshowError.Size = new System.Drawing.Size(104, 32);
			this.lblshowError.TabIndex = 8;
			this.lblshowError.Text = "参数(1)+(2)+(3)不等于100%。";
			this.lblshowError.Visible = false;
			// 
			// l1
			// 
			this.l1.ForeColor = System.Drawing.Color.Red;
			this.l1.Location = new System.Drawing.Point(336, 55);
			this.l1.Name = "l1";
			this.l1.Size = new System.Drawing.Size(56, 17);
			this.l1.TabIndex = 9;
			this.l1.Text = "输入错误";
			this.l1.Visible = false;
			// 
			// l2
			// 
			this.l2.ForeColor = System.Drawing.Color.Red;
			this.l2.Location = new System.Drawing.Point(336, 80);
			this.l2.Name = "l2";
			this.l2.Size = new System.Drawing.Size(56, 17);
			this.l2.TabIndex = 10;
			this.l2.Text = "输入错误";
			this.l2.Visible = false;
			// 
			// l3
			// 
			this.l3.ForeColor = System.Drawing.Color.Red;
			this.l3.Location = new System.Drawing.Point(336, 104);
			this.l3.Name = "l3";
			this.l3.Size = new System.Drawing.Size(56, 17);
			this.l3.TabIndex = 11;
			this.l3.Text = "输入错误";
			this.l3.Visible = false;
			// 
			// l4
			// 
			this.l4.ForeColor = System.Drawing.Color.Red;
			this.l4.Location = new System.Drawing.Point(336, 125);
			this.l4.Name = "l4";
			this.l4.Size = new System.Drawing.Size(56, 17);
			this.l4.TabIndex = 12;
			this.l4.Text = "输入错误";
			this.l4.Visible = false;
			// 
			// dlgEngPreSet
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(522, 256);
			this.Controls.Add(this.l4);
			this.Controls.Add(this.l3);
			this.Controls.Add(this.l2);
			this.Controls.Add(this.l1);
			this.Controls.Add(this.lblshowError);
			this.Controls.Add(this.btnok);
			this.Controls.Add(this.rYear);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.V2);
			this.Controls.Add(this.V3);
			this.Controls.Add(this.V4);
			this.Controls.Add(this.V1);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.rBatch);
			this.Controls.Add(this.btncancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "dlgEngPreSet";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "工程预付款详细设置";
			this.Load += new System.EventHandler(this.dlgMesureAndDesign_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void dlgMesureAndDesign_Load(object sender, System.EventArgs e)
		{
			try
			{
				string sql="select top 1 * from ProjMoneyFlowPrefeeSet";
				DataTable dt =_theModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
				// If the table has no rows or a column is null, the exception is swallowed and the
				// fields keep their designer defaults: empty boxes and batch mode checked.
				DataRow dr = dt.Rows[0];
				V1.Text=dr["Y1"].ToString();
				V2.Text=dr["Y2"].ToString();
				V3.Text=dr["Y3"].ToString();
				V4.Text=dr["perback"].ToString();
				rBatch.Checked=!(bool)dr["isyear"];
				rYear.Checked=(bool)dr["isyear"];
			}
			catch(Exception)
			{}
		}

		private void btnok_Click(object sender, System.EventArgs e)
		{
			// Text that cannot be parsed becomes 0 through the default argument; the checks below
			// tell this apart from a typed "0".
			double dblMeasAndDesign= CommonCSharp.Function.ToDouble(V1.Text,0);
			double dblTopCost=CommonCSharp.Function.ToDouble(V2.Text,0);
			double dblwarning=CommonCSharp.Function.ToDouble(V3.Text,0);
			double dblarrangeprice=CommonCSharp.Function.ToDouble(V4.Text,0);
			int isyear=0;
			if(rYear.Checked)
				isyear=1; 
			// Every error label is hidden first so that only the one for the first failing rule
			// shows.
			l1.Visible=false;
			l2.Visible=false;
			l3.Visible=false;
			l4.Visible=false;
			lblshowError.Visible=false;
			// The three yearly values must sum to exactly 100, e.g. 50+50+0 passes and 50+40
			// fails. Next, each yearly value must be positive unless typed as "0": with V1 "abc",
			// V2 60 and V3 40 the sum is 100, but l1 is shown. The recovery value must be strictly
			// positive, with no exception for 0.
			if(dblMeasAndDesign+dblTopCost+dblwarning!=100)
				lblshowError.Visible=true;
			else if(dblMeasAndDesign <= 0 && V1.Text.Trim()!="0" ) 
				l1.Visible=true; 
			else if(dblTopCost<= 0 && V2.Text.Trim()!="0")
				l2.Visible=true; 
			else if(dblwarning<= 0 && V3.Text.Trim()!="0")
				l3.Visible=true; 
			else if( dblarrangeprice <= 0)
				l4.Visible=true; 
		
			else
			{
				// With no WHERE clause, the update sets these columns on every row, while loading
				// reads only the top one. isyear is written as 1 for per-year mode and 0 for
				// batch.
				string sql="Update ProjMoneyFlowPrefeeSet set Y1={0},Y2={1},Y3={2},perback={3},isyear={4}";
				sql=string.Format(sql,dblMeasAndDesign,dblTopCost,dblwarning,dblarrangeprice,isyear);
				_theModule.ExecuteNonQuery(CommandType.Text,sql);
				Close();
			}
		}

		private void btncancel_Click(object sender, System.EventArgs e)
		{
			// Closes without saving and without setting a DialogResult.
			Close();
		}
	}
}
