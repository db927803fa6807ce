/*
 * Shows a dialog for choosing how to adjust mix proportions. Once TheModule is set, the grid lists
 * adjustment schemes from a PrjAssortChange source. On OK, the caller reads ISALL, ChangeWayID and
 * ChangeNum from the public fields. Ticking the cement frost box clears the adjust-all box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using VersionControl;

namespace ZalbeRex.Dialog.DlgInsertDetail.AssortChange
{
	public class AssortChange : BaseForm
	{
		private System.Windows.Forms.CheckBox ckbChangeAll;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label label1;
		public BaseGrid m_Grid_ChangeMain;
		private System.Windows.Forms.CheckBox ckbChange1;
        private System.Windows.Forms.TextBox txtNum;
        private System.Windows.Forms.Label label2;
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		// 是否调整全部配合比
		public bool ISALL = false;
		// 所选择调整方案的ID
		public int ChangeWayID = -1;
		// 比列调整系数
        public double ChangeNum = 1;

		public AssortChange()
		{
			InitializeComponent();
		}
	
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
		/// Designer supported code
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AssortChange));
			this.ckbChangeAll = new System.Windows.Forms.CheckBox();
			this.m_Grid_ChangeMain = new BaseGrid();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.ckbChange1 = new System.Windows.Forms.CheckBox();
			this.txtNum = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).BeginInit();
			this.SuspendLayout();
			// 
			// ckbChangeAll
			// 
			this.ckbChangeAll.Checked = true;
			this.ckbChangeAll.CheckState = System.Windows.Forms.CheckState.Checked;
			this.ckbChangeAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.ckbChangeAll.Location = new System.Drawing.Point(32, 216);
			this.ckbChangeAll.Name = "ckbChangeAll";
			this.ckbChangeAll.Size = new System.Drawing.Size(120, 24);
			this.ckbChangeAll.TabIndex = 0;
			this.ckbChangeAll.Text = "调整全部配合比";
			// 
			// m_Grid_ChangeMain
			// 
			this.m_Grid_ChangeMain.AutoResize = false;
			this.m_Grid_ChangeMain.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
				":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_Grid_ChangeMain.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_Grid_ChangeMain.ExtendLastCol = true;
			this.m_Grid_ChangeMain.GridCaption = "";
			this.m_Grid_ChangeMain.GridName = "GRIDSTATUS_ChangeWay";
			this.m_Grid_ChangeMain.isFresh = false;
			this.m_Grid_ChangeMain.Location = new System.Drawing.Point(8, 32);
			this.m_Grid_ChangeMain.Name = "m_Grid_ChangeMain";
			this.m_Grid_ChangeMain.ParentGrid = null;
			this.m_Grid_ChangeMain.PrimaryKeyName = "";
			this.m_Grid_ChangeMain.Rows.DefaultSize = 18;
			this.m_Grid_ChangeMain.ScrollTips = true;
			this.m_Grid_ChangeMain.ShowCursor = true;
			this.m_Grid_ChangeMain.Size = new System.Drawing.Size(536, 168);
			this.m_Grid_ChangeMain.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
				"olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
				"Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
				"or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
				"e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both" +
				";}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDark" +
				"Dark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSu" +
				"btotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Control" +
				"DarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;" +
				"}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_Grid_ChangeMain.TabIndex = 5;
			this.m_Grid_ChangeMain.UIElement = null;
			this.m_Grid_ChangeMain.UserData = null;
			this.m_Grid_ChangeMain.UserData2 = null;
			this.m_Grid_ChangeMain.UserData3 = null;
			this.m_Grid_ChangeMain.UserData4 = null;
			// 
			// btnOK
			// 
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOK.Location = new System.Drawing.Point(440, 224);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(96, 23);
			this.btnOK.TabIndex = 6;
			this.btnOK.Text = "确定";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(440, 256);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(96, 23);
			this.btnCancel.TabIndex = 7;
			this.btnCancel.Text = "取消";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(104, 16);
			this.label1.TabIndex = 8;
			this.label1.Text = "选择调整方案";
			// 
			// ckbChange1
			// 
			this.ckbChange1.Checked = true;
			this.ckbChange1.CheckState = System.Windows.Forms.CheckState.Checked;
			this.ckbChange1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.ckbChange1.Location = new System.Drawing.Point(160, 216);
			this.ckbChange1.Name = "ckbChange1";
			this.ckbChange1.Size = new System.Drawing.Size(216, 24);
			this.ckbChange1.TabIndex = 0;
			this.ckbChange1.Text = "水泥抗冻比例调整（调整水泥耗量）";
            this.ckbChange1.CheckedChanged += new System.EventHandler(this.ckbChange1_CheckedChanged);
			// 
			// txtNum
			// 
            this.txtNum.Location = new System.Drawing.Point(232, 248);
			this.txtNum.Name = "txtNum";
			this.txtNum.Size = new System.Drawing.Size(128, 21);
			this.txtNum.TabIndex = 9;
			this.txtNum.Text = "";
			// 
			// label2
            // 
            this.label2.Location = new System.Drawing.Point(176, 250);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(56, 16);
			this.label2.TabIndex = 8;
			this.label2.Text = "系数";
			// 
			// AssortChange
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(562, 292);
			this.Controls.Add(this.txtNum);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.m_Grid_ChangeMain);
			this.Controls.Add(this.ckbChangeAll);
			this.Controls.Add(this.ckbChange1);
			this.Controls.Add(this.label2);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AssortChange";
			this.ShowInTaskbar = false;
			this.Text = "配合比调整";
			((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMain)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			//获取调整全部标记
			ISALL = ckbChangeAll.Checked;

			//获取是否有选择调整方案 如无则调整方案为负数
			for(int nRow=m_Grid_ChangeMain.Rows.Fixed ; nRow<m_Grid_ChangeMain.Rows.Count ; ++nRow)
			{
				// Only the first row whose selection cell converts to true is used; if no row is
				// ticked, ChangeWayID keeps -1.
				object obj=m_Grid_ChangeMain[nRow,m_Grid_ChangeMain.ColFixed+PrjAssortChangeCol.CalisSelect];
				if(CommonCSharp.Function.ToBool(obj,false,false))
				{
					//获取调整方案的ID
					object obj2=m_Grid_ChangeMain[nRow,m_Grid_ChangeMain.ColFixed+PrjAssortChangeCol.CalID];
					ChangeWayID=CommonCSharp.Function.ToInt(obj2,-1,false);
					break;
				}
			}

			// 水泥抗冻比例系数
			if(this.ckbChange1.Checked)
			{
				// The coefficient is read only when the cement box is ticked; otherwise ChangeNum
				// keeps its current value, which is 1 on a fresh dialog.
				ChangeNum=CommonCSharp.Function.ToDouble(txtNum.Text,1,false);
			}

			// Setting DialogResult on a modal dialog closes it, so the caller sees OK only after
			// the fields above are filled.
			this.DialogResult=DialogResult.OK;
		}

		private void ckbChange1_CheckedChanged(object sender, System.EventArgs e)
		{
			if(ckbChange1.Checked)
			{
				this.ckbChangeAll.BackColor=Color.Red;
				// Unticking the cement box later restores neither the colour nor the adjust-all
				// tick.
				this.ckbChangeAll.Checked=false;
			}
		}

		public PrjModule TheModule
		{
			set
			{
				//添加数据列信息
				PrjAssortChange prjAssortChange=new PrjAssortChange();
				// The grid is bound to the column source first; the module is handed over and data
				// loaded with UpdateData afterwards.
				m_Grid_ChangeMain.InitialBaseGrid(null,prjAssortChange);

				prjAssortChange.TheModule=value;

				//添加数据
				this.m_Grid_ChangeMain.GridName="dlg_ChangeMain_Assort";
				m_Grid_ChangeMain.UpdateData(true,null,null);
				m_Grid_ChangeMain.AllowSorting=C1.Win.C1FlexGrid.AllowSortingEnum.None;

				_theModule = value;
			}
		}
		private PrjModule _theModule;

	}
}
