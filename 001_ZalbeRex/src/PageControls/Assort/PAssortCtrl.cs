/*
 * Builds an assortment page with a master tree grid on top and a detail grid below, split by a
 * draggable splitter. InitializeComponent lays out the controls, and the LoadInitial override then
 * binds each grid to its settings and module object, builds the toolbars and context menus, and
 * hooks command clicks to module handlers. DataFromSource2UI fills the main grid and links the
 * detail grid to it. The refresh override keeps the selected rows, and the calculate override runs
 * one named database command.
 */
namespace ZalbeRex.PageControls.Assort
{
	using System;
	using System.Drawing;
	using System.Data;
	using System.Windows.Forms;
	using C1.Win.C1Command;
	using ZalbeRex.Function;
	using ZalbeRex.Static;
	using ZalbeRex.Enum;
	using UI;

	/// <summary>
	/// PAssortCtrl 的摘要说明。
	/// </summary>
	public class PAssortCtrl : ZalbeRex.PageControls.PageControlBase
	{
        #region 控件及变量
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel pnlAssortMain;
        private System.Windows.Forms.Panel pnlAssortDetail;
        public BaseTree m_GridMain;
        public BaseGrid m_GridDetail;
        public BaseTree m_AssortTree;
        private System.ComponentModel.Container components = null;
        #endregion

        public PAssortCtrl()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Both layout strings are shared by all three grids, so editing one changes each grid. The
        /// main panel docks to the top at 200 px, with the 8 px splitter below it, so in the 480 px
        /// control the detail panel fills the remaining 480 - 208 = 272 px.
        /// </summary>
        private void InitializeComponent()
        {
            string columnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            string styleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";

            this.pnlAssortMain = new System.Windows.Forms.Panel();
            this.m_GridMain = new BaseTree();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.pnlAssortDetail = new System.Windows.Forms.Panel();
            this.m_GridDetail = new BaseGrid();
            this.m_AssortTree = new BaseTree();
            this.pnlAssortMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).BeginInit();
            this.pnlAssortDetail.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_AssortTree)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlAssortMain
            // 
            this.pnlAssortMain.Controls.Add(this.m_GridMain);
            this.pnlAssortMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlAssortMain.Location = new System.Drawing.Point(0, 0);
            this.pnlAssortMain.Name = "pnlAssortMain";
            this.pnlAssortMain.Size = new System.Drawing.Size(800, 200);
            this.pnlAssortMain.TabIndex = 0;
            // 
            // m_GridMain
            // 
            this.m_GridMain.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_GridMain.AutoResize = false;
            this.m_GridMain.ColumnInfo = columnInfo;
            this.m_GridMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridMain.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_GridMain.ExtendLastCol = true;
            this.m_GridMain.GridCaption = "";
            this.m_GridMain.GridName = "";
            this.m_GridMain.Location = new System.Drawing.Point(0, 0);
            this.m_GridMain.Name = "m_GridMain";
            this.m_GridMain.ParentGrid = null;
            this.m_GridMain.PrimaryKeyName = "";
            this.m_GridMain.Rows.DefaultSize = 18;
            this.m_GridMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_GridMain.ShowCursor = true;
            this.m_GridMain.Size = new System.Drawing.Size(800, 200);
            this.m_GridMain.StyleInfo = styleInfo;
            this.m_GridMain.TabIndex = 5;
            this.m_GridMain.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_GridMain.UIElement = null;
            this.m_GridMain.UserData = null;
            this.m_GridMain.UserData2 = null;
            this.m_GridMain.UserData3 = null;
            this.m_GridMain.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 200);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(800, 8);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // pnlAssortDetail
            // 
            this.pnlAssortDetail.Controls.Add(this.m_GridDetail);
            this.pnlAssortDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAssortDetail.Location = new System.Drawing.Point(0, 208);
            this.pnlAssortDetail.Name = "pnlAssortDetail";
            this.pnlAssortDetail.Size = new System.Drawing.Size(800, 272);
            this.pnlAssortDetail.TabIndex = 2;
            // 
            // m_GridDetail
            // 
            this.m_GridDetail.AutoResize = false;
            this.m_GridDetail.ColumnInfo = columnInfo;
            this.m_GridDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridDetail.ExtendLastCol = true;
            this.m_GridDetail.GridCaption = "";
            this.m_GridDetail.GridName = "";
            this.m_GridDetail.Location = new System.Drawing.Point(0, 0);
            this.m_GridDetail.Name = "m_GridDetail";
            this.m_GridDetail.ParentGrid = null;
            this.m_GridDetail.PrimaryKeyName = "";
            this.m_GridDetail.Rows.DefaultSize = 18;
            this.m_GridDetail.ShowCursor = true;
            this.m_GridDetail.Size = new System.Drawing.Size(800, 272);
            this.m_GridDetail.StyleInfo = styleInfo;
            this.m_GridDetail.TabIndex = 6;
            this.m_GridDetail.UIElement = null;
            this.m_GridDetail.UserData = null;
            this.m_GridDetail.UserData2 = null;
            this.m_GridDetail.UserData3 = null;
            this.m_GridDetail.UserData4 = null;
            // 
            // m_AssortTree
            // 
            this.m_AssortTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_AssortTree.AutoResize = false;
            this.m_AssortTree.ColumnInfo = columnInfo;
            this.m_AssortTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_AssortTree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_AssortTree.ExtendLastCol = true;
            this.m_AssortTree.GridCaption = "";
            this.m_AssortTree.GridName = "";
            this.m_AssortTree.Location = new System.Drawing.Point(0, 0);
            this.m_AssortTree.Name = "m_AssortTree";
            this.m_AssortTree.ParentGrid = null;
            this.m_AssortTree.PrimaryKeyName = "";
            this.m_AssortTree.Rows.DefaultSize = 18;
            this.m_AssortTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_AssortTree.ShowCursor = true;
            this.m_AssortTree.Size = new System.Drawing.Size(800, 144);
            this.m_AssortTree.StyleInfo = styleInfo;
            this.m_AssortTree.TabIndex = 6;
            this.m_AssortTree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_AssortTree.UIElement = null;
            this.m_AssortTree.UserData = null;
            this.m_AssortTree.UserData2 = null;
            this.m_AssortTree.UserData3 = null;
            this.m_AssortTree.UserData4 = null;
            // 
            // PAssortCtrl
            // 
            this.Controls.Add(this.pnlAssortDetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlAssortMain);
            this.Name = "PAssortCtrl";
            this.Size = new System.Drawing.Size(800, 480);
            this.pnlAssortMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridMain)).EndInit();
            this.pnlAssortDetail.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridDetail)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_AssortTree)).EndInit();
            this.ResumeLayout(false);
        }

        #region 各种事件处理
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.LoadInitial();

            // The main grid uses the tree settings and the assortment main module object, while
            // the detail grid at the later step uses the plain grid settings and the detail module
            // object.
            m_GridMain.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjAssortMain);
            m_PageName = EnumPageName.Assort;
            // With the page set to Assort, this gives "Assort_Main", and the detail grid becomes
            // "AssortDetail" with no underscore.
            m_GridMain.GridName = m_PageName + "_Main";
            m_GridMain.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
            C1ToolBar tToolbar1 = m_GridMain.UIElement.CustmerToolBar("添加|删除|复制|粘贴|查看|导入|导出|从定额导入");
            
            // This second toolbar serves as the main grid's context menu; it is added to the
            // control hidden further down.
            C1ToolBar tContextMenu = m_GridMain.UIElement.CustmerToolBar("添加|删除|同级插入|下级插入|上移|下移|升级|降级");
            m_GridMain.UIElement.COMM_GOTODETAIL.Text = "查看引用";
            m_GridMain.UIElement.COMM_GOTODETAIL.ToolTipText = "查看工料机引用";

            C1.Win.C1Command.C1CommandLink cmdLink4 = new C1.Win.C1Command.C1CommandLink();
            C1.Win.C1Command.C1Command COMMRefineRatio = new C1.Win.C1Command.C1Command();
            #region 配合比调整
            // The ratio-adjustment command is registered in the shared command holder and appended
            // to the main toolbar after a delimiter, but its clicks go to the detail module's
            // handler.
            COMMRefineRatio.Text = "配合比调整";
            COMMRefineRatio.Name = "配合比调整";
            COMMRefineRatio.Image = UIResource.ImageList.Images[(int)UIResourceIndex.Replace];

            cmdLink4 = new C1.Win.C1Command.C1CommandLink(COMMRefineRatio);
            cmdLink4.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image | C1.Win.C1Command.ButtonLookFlags.Text;
            cmdLink4.Delimiter = true;
            ItemForm.c1CmdHolderItem.Commands.Add(COMMRefineRatio);
            #endregion
            tToolbar1.CommandLinks.Add(cmdLink4);
            this.pnlAssortMain.Controls.Add(tToolbar1);
            m_GridMain.GridContextMenu = tContextMenu;
            m_GridMain.TheClipFormatFormatEnum = ZalbeRex.Static.ClipBoardFormatEnum.Assort;
            m_GridMain.UIElement.COMM_IMPORT_FROMBASERATION.Click += new C1.Win.C1Command.ClickEventHandler(ItemForm.m_PrjModule.m_PrjAssortMain.COMM_IMPORT_FROMBASERATION_Click);
            COMMRefineRatio.Click += new C1.Win.C1Command.ClickEventHandler(ItemForm.m_PrjModule.m_PrjAssortDetail.cmd_Click);

            m_GridDetail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, m_ItemForm.m_PrjModule.m_PrjAssortDetail);
            m_GridDetail.GridName = m_PageName + "Detail";
            m_GridDetail.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
            
            C1ToolBar tToolbar2 = m_GridDetail.UIElement.CustmerToolBar("添加|删除|替换|查看");
            pnlAssortDetail.Controls.Add(tToolbar2);

            // The detail grid reuses its own toolbar as its context menu.
            m_GridDetail.GridContextMenu = tToolbar2;
            Controls.Add(tContextMenu);
            tContextMenu.Visible = false;

            m_GridDetail.UIElement.COMM_REPLACE.Click += new C1.Win.C1Command.ClickEventHandler(ItemForm.m_PrjModule.m_PrjAssortDetail.COMM_REPLACE_Click);
            Cursor.Current = Cursors.Default;
        }
        
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            base.DataFromSource2UI();

            // The detail grid is linked to the main grid only after the main grid has been
            // refreshed and bound.
            m_GridMain.UpdateData(true, null, null);
            m_GridMain.BindData(null);

            m_GridDetail.ParentGrid = m_GridMain;
            Cursor.Current = Cursors.Default;
        }

        protected override void FuncCalcluteAll()
        {
            try
            {
                // The command text is a name sent with CommandType.Text, and any exception is
                // passed to the shared handler instead of propagating.
                ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "Gs_Assort_ComputeAllPrice");
            }

            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
        }

        protected override void FuncRefreshDataForSelected()
        {
            // Row indices are saved before the refresh and restored afterwards by position, not by
            // record.
            int OldMainRow = m_GridMain.Row;
            int OldDetailRow = m_GridDetail.Row;
            base.FuncRefreshDataForSelected();
            m_GridMain.UpdateData(true, null, null);
            m_GridMain.Row = OldMainRow; //刷新数据之后保证选中的行不变
            m_GridDetail.Row = OldDetailRow;
        }

        #endregion

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // A new array is built on each call, always with the main grid first and the
                // detail grid second.
                BaseGrid[] Grids = new BaseGrid[2];
                Grids[0] = m_GridMain;
                Grids[1] = m_GridDetail;
                return Grids;
            }
        }
	}
}
