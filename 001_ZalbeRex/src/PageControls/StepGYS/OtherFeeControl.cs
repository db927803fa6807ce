/*
 * Shows and maintains the "other fee" list of a project step in one tree grid. LoadInitial binds
 * the grid to the module's other-fee data object, builds a toolbar that doubles as the grid's
 * context menu, and adds an Excel import command whose click goes straight to that data object.
 * DataFromSource2UI loads the OtherFee list into the grid and binds it. BeforeFuncCalcluteAll
 * stores the current grid row in MYRow and AfterFuncCalcluteAll writes it back, so a full
 * recalculation leaves the row index where it was.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZalbeRex.Enum;
using ZalbeRex.Static;

namespace ZalbeRex.PageControls.StepGYS
{
    public class OtherFeeControl : PageControlBase
    {
        private System.Windows.Forms.Panel panelMain;
        public BaseTree m_StepGYSOtherFee;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Row saved by BeforeFuncCalcluteAll for AfterFuncCalcluteAll; it starts at 1, so a
        /// restore with no prior save moves the grid to row 1.
        /// </summary>
        private int MYRow=1;
        public OtherFeeControl()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYSOtherFee = new ZalbeRex.BaseTree();
            this.panelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSOtherFee)).BeginInit();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.m_StepGYSOtherFee);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(776, 472);
            this.panelMain.TabIndex = 0;
            this.panelMain.Paint += new System.Windows.Forms.PaintEventHandler(this.panelMain_Paint);
            // 
            // m_StepGYSOtherFee
            // 
            this.m_StepGYSOtherFee.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_StepGYSOtherFee.AutoResize = false;
            this.m_StepGYSOtherFee.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D;
            this.m_StepGYSOtherFee.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
                "ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_StepGYSOtherFee.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_StepGYSOtherFee.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_StepGYSOtherFee.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_StepGYSOtherFee.ExtendLastCol = true;
            this.m_StepGYSOtherFee.GridCaption = "";
            this.m_StepGYSOtherFee.GridName = "";
            this.m_StepGYSOtherFee.isFresh = false;
            this.m_StepGYSOtherFee.Location = new System.Drawing.Point(0, 0);
            this.m_StepGYSOtherFee.Name = "m_StepGYSOtherFee";
            this.m_StepGYSOtherFee.ParentGrid = null;
            this.m_StepGYSOtherFee.PrimaryKeyName = "";
            this.m_StepGYSOtherFee.Rows.DefaultSize = 18;
            this.m_StepGYSOtherFee.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange;
            this.m_StepGYSOtherFee.ShowCursor = true;
            this.m_StepGYSOtherFee.Size = new System.Drawing.Size(776, 472);
            this.m_StepGYSOtherFee.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Bac" +
                "kColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Contr" +
                "olDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tE" +
                "ditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:B" +
                "eige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bo" +
                "th;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDa" +
                "rkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Control" +
                "DarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_StepGYSOtherFee.TabIndex = 11;
            this.m_StepGYSOtherFee.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_StepGYSOtherFee.UIElement = null;
            this.m_StepGYSOtherFee.UserData = null;
            this.m_StepGYSOtherFee.UserData2 = null;
            this.m_StepGYSOtherFee.UserData3 = null;
            this.m_StepGYSOtherFee.UserData4 = null;
            this.m_StepGYSOtherFee.Click += new System.EventHandler(this.m_StepGYSOtherFee_Click);
            // 
            // OtherFeeControl
            // 
            this.Controls.Add(this.panelMain);
            this.Name = "OtherFeeControl";
            this.Size = new System.Drawing.Size(776, 472);
            this.panelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSOtherFee)).EndInit();
            this.ResumeLayout(false);

        }



        protected override void LoadInitial()
        {

            Cursor.Current = Cursors.WaitCursor;

            this.m_StepGYSOtherFee.InitialBaseGrid(this.m_ItemForm.m_PrjTreeSetting,
                this.m_ItemForm.m_PrjModule.m_PrjStepOtherFee);
            this.m_PageName = EnumPageName.StepGYSOtherFee;
            // The grid name is the page enum's text followed by "_Fundation".
            this.m_StepGYSOtherFee.GridName = this.m_PageName + "_Fundation";


            this.m_StepGYSOtherFee.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);

            C1.Win.C1Command.C1ToolBar myToolBar1;
            // Each pipe-separated caption becomes one command on the returned toolbar, which then
            // serves as the grid's right-click menu.
            myToolBar1 = this.m_StepGYSOtherFee.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级|导入|导出|汇总");

            this.m_StepGYSOtherFee.GridContextMenu = myToolBar1;


            //生成了新的按钮，此按钮可以导入
            C1.Win.C1Command.C1Command c1Command1;
            c1Command1 = new C1.Win.C1Command.C1Command();
            c1Command1.Text = "工程量清单导入";
            c1Command1.ToolTipText = "导入工程量清单Excel表";
            c1Command1.Image = (System.Drawing.Image)UI.UIResource.ImageList.Images[(int)UI.UIResourceIndex.Excel];
            C1.Win.C1Command.C1CommandLink c1CommandLink1;
            c1CommandLink1 = new C1.Win.C1Command.C1CommandLink(c1Command1);
            c1CommandLink1.ButtonLook = C1.Win.C1Command.ButtonLookFlags.Image;
            // Delimiter draws a separator before the import button, setting it apart from the
            // standard commands.
            c1CommandLink1.Delimiter = true;
            myToolBar1.CommandLinks.Add(c1CommandLink1);
            // 
            // ImportExcel
            // 
            c1Command1.Click += new C1.Win.C1Command.ClickEventHandler(this.m_ItemForm.m_PrjModule.m_PrjStepOtherFee.ImportExcel_Click);
            //
            // c1ToolBar1
            //
            this.Controls.Add(myToolBar1);
            // Docked at the top of this control, so it sits above panelMain, which fills the
            // remaining space.
            myToolBar1.Dock = DockStyle.Top;


            // Sets which clipboard format this grid uses for copy and paste.
            this.m_StepGYSOtherFee.TheClipFormatFormatEnum = ClipBoardFormatEnum.StepGYSDepend;

            Cursor.Current = Cursors.Default;

        }
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;

            this.m_StepGYSOtherFee.UpdateData(true, EngineeListType.OtherFee, null);
            this.m_StepGYSOtherFee.BindData(null);

            Cursor.Current = Cursors.Default;
        }
        /// <summary>
        /// 权限配置
        /// </summary>
        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication();
            this.m_StepGYSOtherFee.Invalidate();
            // When _type is 2 or 4, the StepGYSControlSL held in UserData is switched to compose
            // mode; the cast throws if UserData holds another type.
            if (this.m_ItemForm._type == 2 || m_ItemForm._type == 4)
            {
                StepGYSControlSL myControlSL = (StepGYSControlSL)(this.UserData);
                myControlSL.ComposeMode = true;
            }

        }

        protected override void FuncRefreshDataForSelected()
        {
            // The row index is captured before the base refresh and the reload, and written back
            // afterwards, so the selection stays on the same row number.
            int rowTemp = this.m_StepGYSOtherFee.Row;
            base.FuncRefreshDataForSelected();
            this.m_StepGYSOtherFee.UpdateData(true, null, null);
            this.m_StepGYSOtherFee.Row = rowTemp;
        }
        protected override void BeforeFuncCalcluteAll()
        {
            base.BeforeFuncCalcluteAll();
            this.MYRow = this.m_StepGYSOtherFee.Row;
        }
        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            this.m_StepGYSOtherFee.Row = this.MYRow;

        }
        protected override void FuncCalcluteAll()
        {
            // With no grid attached to the data object, a temporary grid and data object tied to
            // the same module are built and given null tree settings, so totals can be computed
            // without this page's grid.
            if (ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid == null)
            {
                BaseTree myStepGYSOtherFee = new BaseTree();
                PrjStepGys.PrjStepOtherFee myTemp = new PrjStepGys.PrjStepOtherFee();
                myTemp.TheModule = this.m_ItemForm.m_PrjModule;
                myStepGYSOtherFee.InitialBaseGrid(null, myTemp);
                myStepGYSOtherFee.UpdateData(true, EngineeListType.OtherFee, null);
                myStepGYSOtherFee.BindData(null);
                // The first row after the fixed header rows becomes current before the totals are
                // aggregated.
                myStepGYSOtherFee.Row = myStepGYSOtherFee.Rows.Fixed;
                myTemp.AggreteAllTotalNode();

                // The load and aggregation are repeated here, as in the branch below.
                myStepGYSOtherFee.UpdateData(true, EngineeListType.OtherFee, null);
                myStepGYSOtherFee.BindData(null);
                myStepGYSOtherFee.Row = myStepGYSOtherFee.Rows.Fixed;
                myTemp.AggreteAllTotalNode();
            }
            else
            {
                ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.UpdateData(true, null, null);
                ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.Row =
                    ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.Rows.Fixed;
                ItemForm.m_PrjModule.m_PrjStepOtherFee.AggreteAllTotalNode();

                //计算两次，
                ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.UpdateData(true, null, null);
                ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.Row =
                    ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid.Rows.Fixed;
                ItemForm.m_PrjModule.m_PrjStepOtherFee.AggreteAllTotalNode();

                // After recalculation, focus moves to the module's own grid.
                this.ActiveControl = ItemForm.m_PrjModule.m_PrjStepOtherFee.TheGrid;
            }
        }
        private void m_StepGYSOtherFee_Click(object sender, System.EventArgs e)
        {

        }

        private void panelMain_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {

        }
        override public BaseGrid[] SortedBaseGrid
        {
            get
            {
                // A one-element array, because this page holds only one grid.
                BaseGrid[] myRes = new BaseGrid[1];
                myRes[0] = m_StepGYSOtherFee;
                return myRes;
            }
        }
    }
}
