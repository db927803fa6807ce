/*
 * A WinForms page control that shows one tree grid under a title bar, bound to the project
 * module's data. LoadInitial binds and configures the grid, and DataFromSource2UI reloads it and
 * moves the cursor to the first data row. FuncCalcluteAll runs a recalculation on the database and
 * then reloads the grid. The Before and After hooks save the current row into MYRow and put it
 * back.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZalbeRex;
using ZalbeRex.PageControls;   
using System.Data.SqlClient ; 
using System.Data;
using System.Data.OleDb;
 

namespace ZalbeRex.PageControls.FinalGYS
{
    public class PrjpeopleMoveSL :  PageControlBase
    { 
        private System.Windows.Forms.Panel pnltitle;
        private System.Windows.Forms.Panel pnlMain;
        private BaseTree m_PeopleMove; 
        private System.Windows.Forms.Label lblTitle;
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
 
 
        public PrjpeopleMoveSL()
        {
           
            InitializeComponent();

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

        #region 组件设计器生成的代码
        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器 
        /// 修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.pnltitle = new System.Windows.Forms.Panel();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_PeopleMove = new BaseTree();
            this.pnltitle.SuspendLayout();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_PeopleMove)).BeginInit();
            this.SuspendLayout();
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.lblTitle);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(616, 24);
            this.pnltitle.TabIndex = 7;
            // 
            // lblTitle
            // 
            this.lblTitle.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblTitle.Location = new System.Drawing.Point(0, 0);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(128, 24);
            this.lblTitle.TabIndex = 0;
            this.lblTitle.Text = "移民环境投资:";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_PeopleMove);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 24);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(616, 400);
            this.pnlMain.TabIndex = 8;
            // 
            // m_PeopleMove
            // 
            this.m_PeopleMove.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_PeopleMove.AutoResize = false;
            this.m_PeopleMove.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D;
            this.m_PeopleMove.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_PeopleMove.DefaultRow = "0";
            this.m_PeopleMove.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_PeopleMove.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_PeopleMove.ExtendLastCol = true;
            this.m_PeopleMove.GridCaption = "";
            this.m_PeopleMove.GridName = "";
            this.m_PeopleMove.isFresh = false;
            this.m_PeopleMove.Location = new System.Drawing.Point(0, 0);
            this.m_PeopleMove.Name = "m_PeopleMove";
            this.m_PeopleMove.ParentGrid = null;
            this.m_PeopleMove.PrimaryKeyName = "";
            this.m_PeopleMove.Rows.DefaultSize = 18;
            this.m_PeopleMove.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox;
            this.m_PeopleMove.Size = new System.Drawing.Size(616, 400);
            this.m_PeopleMove.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
                "olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
                "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
                "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
                "e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both" +
                ";}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
                "total2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDa" +
                "rkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_PeopleMove.TabIndex = 4;
            this.m_PeopleMove.ShowCursor = true;
            this.m_PeopleMove.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_PeopleMove.UIElement = null;
            this.m_PeopleMove.UserData = null;
            this.m_PeopleMove.UserData2 = null;
            this.m_PeopleMove.UserData3 = null;
            this.m_PeopleMove.UserData4 = null;
            this.m_PeopleMove.Dock = System.Windows.Forms.DockStyle.Fill;
            // 
            // PrjpeopleMoveSL
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjpeopleMoveSL";
            this.Size = new System.Drawing.Size(616, 424);
            this.pnltitle.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_PeopleMove)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion  

        #region//0.1初始化
        /// <summary>
        /// Holds the grid row across a recalculation. BeforeFuncCalcluteAll writes it and
        /// AfterFuncCalcluteAll reads it back, so a restore before any save returns to row 1.
        /// </summary>
        int    MYRow = 1;  
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.LoadInitial();

            // Binds the tree grid to the project's tree settings and to this page's data object.
            // The later lines in this method configure the bound grid.
            m_PeopleMove.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_prjMoneyPeopleMoveSL);
 
            m_PageName = ZalbeRex.Enum.EnumPageName.peopleMove; 
            m_PeopleMove.GridName = m_PageName + "_peopleMove";

            this.m_PeopleMove.UIElement = new UI.UIElement(m_ItemForm.c1CmdHolderItem);
            // The same toolbar is added to this control and also serves as the grid's context
            // menu.
            this.Controls.Add(this.m_PeopleMove.UIElement.COMM_TREETOOLBAR);
            this.m_PeopleMove.GridContextMenu = this.m_PeopleMove.UIElement.COMM_TREETOOLBAR;

            // When the data's sort ID is 85000 the title changes. Otherwise it keeps the text set
            // in InitializeComponent.
            if (m_ItemForm.m_PrjModule.m_prjMoneyPeopleMoveSL.TheGlobalRationSort.ID == 85000)
                lblTitle.Text = "专项部分:";


           System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        #endregion 
 
        #region//0.2数据与UI之间交互的基本接口（1、从数据到界面；2、从界面到数据）
        /// <summary> 
        ///数据从ProjTableSc到UI（界面）的显示转换
        /// </summary>
        protected override void DataFromSource2UI() 
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.DataFromSource2UI();

            m_PeopleMove.UpdateData(true, null, null);
            // Rows.Fixed is the number of header rows, so this selects the first data row.
            m_PeopleMove.Row = m_PeopleMove.Rows.Fixed;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            MYRow = m_PeopleMove.Row;

        }
        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            m_PeopleMove.Row = MYRow;
        }


        protected override void FuncCalcluteAll()
        {

            string sql = "GS_MoneyPeopleMove_update_compute";
            // By default the procedure name alone is sent as command text.
            if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 500 && m_ItemForm.m_PrjModule.m_PrjProperty.is2014)
            {
             // The statements run in order: the codesort 0 row first copies totol from codesort
             // -100, then codesort 4 gets the sum of rows 0, 1 and 2, with null counted as zero.
             // For example, -100=50, 1=20 and 2=null give row 0=50 and row 4=70.
             sql = "update dbo.ProjtablePepoleMove set totol=(select totol from dbo.ProjtablePepoleMove where codesort=-100 ) where codesort=0 " +
               " update dbo.ProjtablePepoleMove set totol=(select  sum( isnull(totol,0)) from dbo.ProjtablePepoleMove where codesort=0 or codesort=1 or codesort=2) where codesort=4";
                
            }

            m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql);
            // UpdateData reloads the grid and can move the cursor, so the row is saved before it
            // and set again after it.
            int MyRow = m_PeopleMove.Row;
            m_PeopleMove.UpdateData(true, null, null);
            m_PeopleMove.Row = MyRow;
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // This page has only one grid, so the array holds a single entry.
                BaseGrid[] baseSet = new BaseGrid[1];
                baseSet[0] = this.m_PeopleMove;
                return baseSet;
            }
        }

         

        #endregion 
    }
}
