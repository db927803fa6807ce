/*
 * Lets the user build a formula by typing, or by inserting items from two lists and operator
 * buttons, and checks it before accepting it. ShowDialog fills the text box and the item list from
 * the caller's arguments. When asked, it also loads constants through GetConstList and adds them
 * to the same collection, which then serves as the set of allowed names. All list double-clicks
 * and operator buttons go to InsertString. On OK, FormulaValidate parses the text, and each
 * variable it returns must be in the allowed set; the accepted text is read back through
 * m_Formula.
 */
using System;
using System.Drawing;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

using VbLibrary.DataLayer;

using ZalbeRex.Static;
using VbLibrary;
namespace ZalbeRex.Dialog.DlgFormula
{
	/// <summary>
	/// DlgFormula 的摘要说明。
	/// </summary>
	public class DlgFormula : BaseForm
	{
		private System.Windows.Forms.ListBox lst_mtable;
		private System.Windows.Forms.ListBox lstConst;
		private System.Windows.Forms.TextBox txtFormula;
		private System.Windows.Forms.Button btnadd;
		private System.Windows.Forms.Button btnRk;
		private System.Windows.Forms.Button btnLk;
		private System.Windows.Forms.Button btndiv;
		private System.Windows.Forms.Button btnMult;
		private System.Windows.Forms.Button btnSub;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnok;
		private System.Windows.Forms.Button btncancel;
		/// <summary>
		/// Whether a blank formula may be accepted on OK; ShowDialog sets it on each call.
		/// </summary>
		private bool m_CanEmpty;
		/// <summary>
		/// Names a formula may use: the caller's item list plus, when constants are loaded, every
		/// constant name.
		/// </summary>
		private StringCollection m_StringList;
		/// <summary>
		/// Text returned by m_Formula. It starts as the passed formula and is replaced by the
		/// trimmed text only when OK succeeds, so after a cancel the caller gets the original text
		/// back.
		/// </summary>
		private string m_Formual;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public DlgFormula()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();

			SpecialInial();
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgFormula));
			this.lst_mtable = new System.Windows.Forms.ListBox();
			this.lstConst = new System.Windows.Forms.ListBox();
			this.txtFormula = new System.Windows.Forms.TextBox();
			this.btnadd = new System.Windows.Forms.Button();
			this.btnRk = new System.Windows.Forms.Button();
			this.btnLk = new System.Windows.Forms.Button();
			this.btndiv = new System.Windows.Forms.Button();
			this.btnMult = new System.Windows.Forms.Button();
			this.btnSub = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.btnok = new System.Windows.Forms.Button();
			this.btncancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lst_mtable
			// 
			this.lst_mtable.ItemHeight = 12;
			this.lst_mtable.Location = new System.Drawing.Point(16, 136);
			this.lst_mtable.Name = "lst_mtable";
			this.lst_mtable.Size = new System.Drawing.Size(312, 208);
			this.lst_mtable.TabIndex = 0;
			// 
			// lstConst
			// 
			this.lstConst.ItemHeight = 12;
			this.lstConst.Location = new System.Drawing.Point(336, 136);
			this.lstConst.Name = "lstConst";
			this.lstConst.Size = new System.Drawing.Size(160, 208);
			this.lstConst.TabIndex = 1;
			// 
			// txtFormula
			// 
			this.txtFormula.Location = new System.Drawing.Point(8, 8);
			this.txtFormula.Multiline = true;
			this.txtFormula.Name = "txtFormula";
			this.txtFormula.Size = new System.Drawing.Size(488, 88);
			this.txtFormula.TabIndex = 2;
			this.txtFormula.Text = "";
			// 
			// btnadd
			// 
			this.btnadd.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnadd.Location = new System.Drawing.Point(24, 104);
			this.btnadd.Name = "btnadd";
			this.btnadd.Size = new System.Drawing.Size(24, 24);
			this.btnadd.TabIndex = 3;
			this.btnadd.Text = "+";
			// 
			// btnRk
			// 
			this.btnRk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnRk.Location = new System.Drawing.Point(232, 104);
			this.btnRk.Name = "btnRk";
			this.btnRk.Size = new System.Drawing.Size(24, 24);
			this.btnRk.TabIndex = 4;
			this.btnRk.Text = ")";
			// 
			// btnLk
			// 
			this.btnLk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnLk.Location = new System.Drawing.Point(192, 104);
			this.btnLk.Name = "btnLk";
			this.btnLk.Size = new System.Drawing.Size(24, 24);
			this.btnLk.TabIndex = 5;
			this.btnLk.Text = "(";
			// 
			// btndiv
			// 
			this.btndiv.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btndiv.Location = new System.Drawing.Point(152, 104);
			this.btndiv.Name = "btndiv";
			this.btndiv.Size = new System.Drawing.Size(24, 24);
			this.btndiv.TabIndex = 6;
			this.btndiv.Text = "/";
			// 
			// btnMult
			// 
			this.btnMult.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnMult.Location = new System.Drawing.Point(104, 104);
			this.btnMult.Name = "btnMult";
			this.btnMult.Size = new System.Drawing.Size(24, 24);
			this.btnMult.TabIndex = 7;
			this.btnMult.Text = "*";
			// 
			// btnSub
			// 
			this.btnSub.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnSub.Location = new System.Drawing.Point(64, 104);
			this.btnSub.Name = "btnSub";
			this.btnSub.Size = new System.Drawing.Size(24, 24);
			this.btnSub.TabIndex = 8;
			this.btnSub.Text = "-";
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Location = new System.Drawing.Point(376, 112);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(80, 16);
			this.label1.TabIndex = 9;
			this.label1.Text = "常量列表";
			// 
			// btnok
			// 
			this.btnok.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnok.Location = new System.Drawing.Point(520, 40);
			this.btnok.Name = "btnok";
			this.btnok.Size = new System.Drawing.Size(64, 24);
			this.btnok.TabIndex = 10;
			this.btnok.Text = "确定";
			this.btnok.Click += new System.EventHandler(this.btnok_Click);
			// 
			// btncancel
			// 
			this.btncancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btncancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btncancel.Location = new System.Drawing.Point(520, 80);
			this.btncancel.Name = "btncancel";
			this.btncancel.Size = new System.Drawing.Size(64, 24);
			this.btncancel.TabIndex = 11;
			this.btncancel.Text = "取消";
			// 
			// DlgFormula
			// 
			this.AcceptButton = this.btnok;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btncancel;
			this.ClientSize = new System.Drawing.Size(592, 354);
			this.Controls.Add(this.btncancel);
			this.Controls.Add(this.btnok);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnSub);
			this.Controls.Add(this.btnMult);
			this.Controls.Add(this.btndiv);
			this.Controls.Add(this.btnLk);
			this.Controls.Add(this.btnRk);
			this.Controls.Add(this.btnadd);
			this.Controls.Add(this.txtFormula);
			this.Controls.Add(this.lstConst);
			this.Controls.Add(this.lst_mtable);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgFormula";
			this.ShowInTaskbar = false;
			this.Text = "公式编辑器";
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// 特殊初始化
		/// </summary>
		private void SpecialInial()
		{
			// All eight sources share one handler, which tells them apart by sender.
			lstConst.DoubleClick+=new EventHandler(InsertString);
			lst_mtable.DoubleClick+=new EventHandler(InsertString);
			btnadd.Click+=new EventHandler(InsertString);
			btndiv.Click+=new EventHandler(InsertString);            
            btnLk.Click+=new EventHandler(InsertString);
			btnMult.Click+=new EventHandler(InsertString);
			btnRk.Click+=new EventHandler(InsertString);
			btnSub.Click+=new EventHandler(InsertString);            
		}

		/// <summary>
		/// 显示对话框
		/// </summary>
		/// <param name="list">取数项目</param>
		/// <param name="formula">公式</param>
		/// <param name="bNeedConst">是否需要常量列表</param>
		/// <param name="allowEmpty">是否允许为空</param>
		/// <returns></returns>
		public DialogResult ShowDialog(StringCollection list,string formula,bool bNeedConst,bool allowEmpty)
		{
			if(formula == null)
				txtFormula.Text="";
			else
				txtFormula.Text = formula;
			// A null formula has already become an empty string here, so m_Formula does not return
			// null after this call.
			m_Formual = txtFormula.Text;
			m_CanEmpty = allowEmpty;
			m_StringList = list;
			this.lst_mtable.Items.Clear();
			// 取数表名
			if (m_StringList != null && m_StringList.Count > 0) 
			{
				foreach(string s in m_StringList)
				{
					this.lst_mtable.Items.Add(s);
				}
			}
			if(bNeedConst)
			{
				// 常量列表
				this.lstConst.Items.Clear();
				// If the stored procedure returns no rows, GetConstList yields one empty string,
				// which is then listed and added as an allowed name.
				string[] ssTemp = GetConstList(ConstnFormula.ConstFormula);
				if (this.m_StringList == null)
					this.m_StringList = new StringCollection();
				int i,j = ssTemp.Length;
				for (i=0; i<=j-1; i++)
				{
					// Constants go into the same collection object the caller passed, so they
					// count as valid names in FormulaValidate and also stay in the caller's
					// collection after the dialog closes.
					this.m_StringList.Add(ssTemp[i]);
				}
				this.lstConst.Items.AddRange(ssTemp);
			}
			return this.ShowDialog();
		}
		/// <summary>
		/// 获得常量列表
		/// </summary>
		/// <param name="Sort"></param>
		/// <returns></returns>
		private  string[] GetConstList(int  Sort)
		{
		
			int s_Sort = Sort;
			SqlParameter[] paras = {
									   new SqlParameter("@Sort",SqlDbType.Int,4,ParameterDirection.Input,false,10,0,"",DataRowVersion.Proposed,s_Sort)
								   };
			// Runs the stored procedure with the given Sort value and takes the name column of
			// each row of the first result table, in row order.
			DataSet ds = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr,CommandType.StoredProcedure,"[dbo].[PR_GljConst_SelectAll]",paras);

			int iCount = ds.Tables[0].Rows.Count;
			string[] ssTemp = new string[iCount];
			if (iCount > 0)
			{
				for(int i = 0;i<=iCount - 1;i++)
				{
					ssTemp[i] = ds.Tables[0].Rows[i][ConsntCols.ColName].ToString();
				}
				return ssTemp;
			}
			else
			{
				return new string[]{""};
			}
		}

		/// <summary>
		/// 确定
		/// </summary>
		private void btnok_Click(object sender, System.EventArgs e)
		{
			bool bOK = true;
			// A blank or whitespace-only formula skips parsing and is accepted only when
			// allowEmpty was true.
			if (txtFormula.Text.Trim().Length > 0)
			{
				bOK = this.FormulaValidate(txtFormula.Text.Trim(),m_StringList);
			}
			else
			{
				bOK = m_CanEmpty;
			}
			if(bOK)
			{
				m_Formual = txtFormula.Text.Trim();
				// Setting DialogResult closes the modal dialog; on failure the dialog stays open
				// and the error is shown.
				this.DialogResult = DialogResult.OK;
			}
			else
				Resource.ShowError("FOMULA_VALID_ERROR");
		}
		/// <summary>
		/// 向编辑框的光标处插入文本
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void InsertString(object sender,EventArgs e)
		{
			// Focus comes first so that SelectedText replaces the current selection; with nothing
			// selected, the text goes in at the caret.
			this.txtFormula.Focus();
			// 何人驱动
			if (sender == this.lst_mtable)
			{
				if(this.lst_mtable.SelectedIndex >= 0)
					this.txtFormula.SelectedText = this.lst_mtable.SelectedItem.ToString();
			}
			else if (sender == this.lstConst)
			{
				if(this.lstConst.SelectedIndex >= 0)
					this.txtFormula.SelectedText = this.lstConst.SelectedItem.ToString();
			}
			else
			{
				// Operator buttons insert their caption, e.g. the ( button inserts "(".
				txtFormula.SelectedText = ((Button)sender).Text.ToString();
			}
		}
		/// <summary>
		/// 公式检验
		/// </summary>
		/// <param name="Formula"></param>
		/// <param name="list"></param>
		/// <returns></returns>
		private bool FormulaValidate(string Formula,StringCollection list)
		{
			CustomFormula.FormulaParser prser = new CustomFormula.FormulaParser();
			// 取得变量列表
			string[] ssTemp = prser.SetFormula(Formula);
			// A parse that returns null or no variables is rejected.
			if ((ssTemp == null) || (ssTemp.Length <= 0)) return false;
			for(int i = 0; i<=ssTemp.Length-1; i++)
			{
				// Example: if the parser returns A and B, both must be in list; one unknown name
				// fails the whole formula. StringCollection.Contains compares case-sensitively.
				if (!list.Contains(ssTemp[i]))
					return false;
			}
			return true;
		}
		/// <summary>
		/// 获得公式文本
		/// </summary>
		public string m_Formula
		{
			get{return m_Formual;}
		}
	}
}
