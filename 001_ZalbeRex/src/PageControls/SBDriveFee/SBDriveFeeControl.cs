/*
 * Shows a fee page with two grids: a top grid bound to the project's m_PrjSBDriveFee data, with a
 * toolbar, and a lower grid showing m_SBdrivefeeTable inside a group box under two caption labels.
 * LoadInitial wires both grids. DataFromSource2UI then loads them, and a refresh keeps the top
 * grid's selected row.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using C1.Win.C1Command;
using ZalbeRex.Static;
using ZalbeRex.Enum;

using ZalbeRex.Function;
namespace ZalbeRex.PageControls.SBDriveFee
{
	/// <summary>
	/// SBDriveFeeControl 的摘要说明。
	/// </summary>
    public class SBDriveFeeControl : PageControlBase
    {
        public BaseGrid m_Grid_SBDriveFee;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label1;
        public BaseGrid tblgrid;
        private System.Windows.Forms.Label label2;

        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        public SBDriveFeeControl()
        {
            // 该调用是 Windows.Forms 窗体设计器所必需的。
            InitializeComponent();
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

        #region 组件设计器生成的代码
        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器 
        /// 修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.m_Grid_SBDriveFee = new ZalbeRex.BaseGrid();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.tblgrid = new ZalbeRex.BaseGrid();
            this.label2 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_SBDriveFee)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tblgrid)).BeginInit();
            this.SuspendLayout();
            // 
            // m_Grid_SBDriveFee
            // 
            this.m_Grid_SBDriveFee.AutoResize = false;
            this.m_Grid_SBDriveFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_SBDriveFee.Dock = System.Windows.Forms.DockStyle.Top;
            this.m_Grid_SBDriveFee.ExtendLastCol = true;
            this.m_Grid_SBDriveFee.GridCaption = "";
            this.m_Grid_SBDriveFee.GridName = "";
            this.m_Grid_SBDriveFee.Location = new System.Drawing.Point(0, 0);
            this.m_Grid_SBDriveFee.Name = "m_Grid_SBDriveFee";
            this.m_Grid_SBDriveFee.ParentGrid = null;
            this.m_Grid_SBDriveFee.PrimaryKeyName = "";
            this.m_Grid_SBDriveFee.Rows.DefaultSize = 18;
            this.m_Grid_SBDriveFee.ShowCursor = true;
            this.m_Grid_SBDriveFee.Size = new System.Drawing.Size(584, 232);
            this.m_Grid_SBDriveFee.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
                "Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
                "lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
                "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
                "e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;" +
                "}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
                "al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubt" +
                "otal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_SBDriveFee.TabIndex = 2;
            this.m_Grid_SBDriveFee.UIElement = null;
            this.m_Grid_SBDriveFee.UserData = null;
            this.m_Grid_SBDriveFee.UserData2 = null;
            this.m_Grid_SBDriveFee.UserData3 = null;
            this.m_Grid_SBDriveFee.UserData4 = null;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.tblgrid);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.Location = new System.Drawing.Point(0, 232);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(584, 288);
            this.groupBox1.TabIndex = 3;
            this.groupBox1.TabStop = false;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(3, 17);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(578, 40);
            this.label1.TabIndex = 0;
            this.label1.Text = "运杂综合费率=运杂费率+（1+运杂费率）×采购及保险费率+运输保险费率+特大（重）件运输增加费率";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tblgrid
            // 
            this.tblgrid.AutoResize = false;
            this.tblgrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.tblgrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblgrid.ExtendLastCol = true;
            this.tblgrid.GridCaption = "";
            this.tblgrid.GridName = "";
            this.tblgrid.Location = new System.Drawing.Point(3, 97);
            this.tblgrid.Name = "tblgrid";
            this.tblgrid.ParentGrid = null;
            this.tblgrid.PrimaryKeyName = "";
            this.tblgrid.Rows.DefaultSize = 18;
            this.tblgrid.ShowCursor = true;
            this.tblgrid.Size = new System.Drawing.Size(578, 188);
            this.tblgrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
                "Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contro" +
                "lDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
                "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
                "e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;" +
                "}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtot" +
                "al2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubt" +
                "otal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.tblgrid.TabIndex = 3;
            this.tblgrid.UIElement = null;
            this.tblgrid.UserData = null;
            this.tblgrid.UserData2 = null;
            this.tblgrid.UserData3 = null;
            this.tblgrid.UserData4 = null;
            // 
            // label2
            // 
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(3, 57);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(578, 40);
            this.label2.TabIndex = 4;
            this.label2.Text = "主要设备运杂费率表";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // SBDriveFeeControl
            // 
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.m_Grid_SBDriveFee);
            this.Name = "SBDriveFeeControl";
            this.Size = new System.Drawing.Size(584, 520);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_SBDriveFee)).EndInit();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tblgrid)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        protected override void LoadInitial()
		{
            // m_PageName is set before any grid name is built because both names are prefixed with
            // it; for SBDriveFee the top grid becomes SBDriveFeeMain.
            m_Grid_SBDriveFee.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjSBDriveFee);
			m_PageName=ZalbeRex.Enum.EnumPageName.SBDriveFee;
			
			m_Grid_SBDriveFee.GridName=m_PageName+"Main";
			// The UIElement must exist before CustmerToolBar is called on it below.
			m_Grid_SBDriveFee.UIElement=new UI.UIElement(this.ItemForm.c1CmdHolderItem); 
            C1ToolBar _tbr = m_Grid_SBDriveFee.UIElement.CustmerToolBar("添加|删除|导入|导出");

            // The toolbar is added to this control and also serves as the grid's context menu, so
            // both offer the same commands.
            this.Controls.Add(_tbr);//添加到工具栏集合中
            //工具栏与自定栏菜单绑定
            m_Grid_SBDriveFee.GridContextMenu = _tbr;


            // The lower grid shares the grid settings but has its own data source and gets no
            // toolbar.
            tblgrid.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_SBdrivefeeTable);
            tblgrid.GridName = m_PageName + "_table";
			

			m_Grid_SBDriveFee.TheClipFormatFormatEnum=ClipBoardFormatEnum.SBDriveFee;


			 
		}
		protected override void DataFromSource2UI()
		{
			// Only the top grid is bound after updating; the lower grid is just updated.
			m_Grid_SBDriveFee.UpdateData(true,null,null);
			// 绑
			m_Grid_SBDriveFee.BindData(null);
            tblgrid.UpdateData(true, null, null);
		}

		protected override void FuncRefreshDataForSelected()
		{
			// The row is saved before the base refresh and the update, then restored, so the
			// selection survives the reload.
			int selected=m_Grid_SBDriveFee.Row;
			base.FuncRefreshDataForSelected();
			m_Grid_SBDriveFee.UpdateData(true,null,null);// 更新
			m_Grid_SBDriveFee.Row=selected;

		}

		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// Only the top grid is returned; tblgrid is left out.
				BaseGrid[] grids =new BaseGrid[1];
				grids[0]=m_Grid_SBDriveFee;
				return grids;
			}
		}
	}
}
