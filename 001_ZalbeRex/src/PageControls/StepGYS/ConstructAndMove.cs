/*
 * A page that shows one tree grid filling a panel and bound to the project module's
 * construct-and-move step object. LoadInitial binds the grid to the tree settings and that step.
 * It also builds a toolbar that doubles as the grid's context menu, with an added import command
 * routed to the step. DataFromSource2UI loads rows and then binds them. Around recalculate-all,
 * the selected row is saved in MYRow before and restored after. FuncCalcluteAll refreshes the
 * step's grid and re-aggregates totals.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1Command;


using UI;




using ZalbeRex.PrjStepGys;
using ZalbeRex.Static;


namespace ZalbeRex.PageControls.StepGYS
{
    public class ConstructAndMove : ZalbeRex.PageControls.PageControlBase
    {
        private System.Windows.Forms.Panel panelMain;
        /// <summary>
        /// Holds the selected grid row between BeforeFuncCalcluteAll and AfterFuncCalcluteAll;
        /// starts at 1.
        /// </summary>
        private int MYRow = 1;
        public BaseTree m_StepGYSConstructAndMove;
        private System.ComponentModel.IContainer components = null;

        public ConstructAndMove()
        {
            InitializeComponent();
        }

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Web 窗体设计器生成的代码
        private void InitializeComponent()
        {
            this.panelMain = new System.Windows.Forms.Panel();
            this.m_StepGYSConstructAndMove = new BaseTree();
            this.panelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSConstructAndMove)).BeginInit();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.m_StepGYSConstructAndMove);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(744, 472);
            this.panelMain.TabIndex = 1;
            // 
            // m_StepGYSConstructAndMove
            // 
            this.m_StepGYSConstructAndMove.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_StepGYSConstructAndMove.AutoResize = false;
            this.m_StepGYSConstructAndMove.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed" +
                ":CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed" +
                ":CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_StepGYSConstructAndMove.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_StepGYSConstructAndMove.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_StepGYSConstructAndMove.ExtendLastCol = true;
            this.m_StepGYSConstructAndMove.GridCaption = "";
            this.m_StepGYSConstructAndMove.GridName = "";
            this.m_StepGYSConstructAndMove.Location = new System.Drawing.Point(0, 0);
            this.m_StepGYSConstructAndMove.Name = "m_StepGYSConstructAndMove";
            this.m_StepGYSConstructAndMove.ParentGrid = null;
            this.m_StepGYSConstructAndMove.PrimaryKeyName = "";
            this.m_StepGYSConstructAndMove.Rows.DefaultSize = 18;
            this.m_StepGYSConstructAndMove.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            this.m_StepGYSConstructAndMove.ShowCursor = true;
            this.m_StepGYSConstructAndMove.Size = new System.Drawing.Size(744, 472);
            this.m_StepGYSConstructAndMove.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackC" +
                "olor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Co" +
                "ntrolDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus" +
                "{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColo" +
                "r:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDar" +
                "k,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:Contr" +
                "olDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White" +
                ";}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:Con" +
                "trolDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:Whi" +
                "te;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_StepGYSConstructAndMove.TabIndex = 11;
            this.m_StepGYSConstructAndMove.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_StepGYSConstructAndMove.UIElement = null;
            this.m_StepGYSConstructAndMove.UserData = null;
            this.m_StepGYSConstructAndMove.UserData2 = null;
            this.m_StepGYSConstructAndMove.UserData3 = null;
            this.m_StepGYSConstructAndMove.UserData4 = null;
            // 
            // ConstructAndMove
            // 
            this.Controls.Add(this.panelMain);
            this.Name = "ConstructAndMove";
            this.Size = new System.Drawing.Size(744, 472);
            this.panelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_StepGYSConstructAndMove)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;

            // The module's step object passed here is the same one whose ImportExcel_Click handles
            // the import command added below.
            m_StepGYSConstructAndMove.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjStepConstructAndMove);
            m_PageName = Enum.EnumPageName.StepGYSConstructAndMove;
            // The grid name is the page-name enum text plus the "_Fundation" suffix.
            m_StepGYSConstructAndMove.GridName = m_PageName + "_Fundation";
            m_StepGYSConstructAndMove.UIElement = new UIElement(ItemForm.c1CmdHolderItem);
            // Commands come from a pipe-separated caption list; this one toolbar is both the
            // grid's context menu and, once docked, the page's top bar.
            C1ToolBar tb = m_StepGYSConstructAndMove.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级|汇总");
            m_StepGYSConstructAndMove.GridContextMenu = tb;
            C1Command cmd = new C1Command();
            cmd.Text = "导入";
            cmd.Image = UIResource.ImageList.Images[UIResourceIndex.Excel];
            C1CommandLink cl = new C1CommandLink(cmd);
            cl.ButtonLook = ButtonLookFlags.Text | ButtonLookFlags.Image;
            cl.Delimiter = true;
            tb.CommandLinks.Add(cl);
            // The import click is handled by the step object, not by this page.
            cmd.Click += new ClickEventHandler(m_ItemForm.m_PrjModule.m_PrjStepConstructAndMove.ImportExcel_Click);
            Controls.Add(tb);
            tb.Dock = System.Windows.Forms.DockStyle.Top;
            Cursor.Current = Cursors.Default;
        }

        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;

            // Rows are loaded first and bound second; BindData without the prior UpdateData would
            // bind whatever data the grid already held.
            m_StepGYSConstructAndMove.UpdateData(true, EngineeListType.ConstructAndMove, null);
            m_StepGYSConstructAndMove.BindData(null);

            Cursor.Current = Cursors.Default;
        }

        public override void PurviewAuthentication()
        {
            base.PurviewAuthentication ();
            m_StepGYSConstructAndMove.Invalidate();
        }

        protected override void FuncRefreshDataForSelected()
        {
            // The current row is kept because the base refresh and UpdateData can move the
            // selection.
            int myRow = m_StepGYSConstructAndMove.Row;
            base.FuncRefreshDataForSelected();
            m_StepGYSConstructAndMove.UpdateData(true, null, null);
            m_StepGYSConstructAndMove.Row = myRow;
        }

        protected override void BeforeFuncCalcluteAll()
        {
            base .BeforeFuncCalcluteAll ();
            MYRow = m_StepGYSConstructAndMove.Row;
        }

        protected override void AfterFuncCalcluteAll()
        {
            base.AfterFuncCalcluteAll();
            m_StepGYSConstructAndMove.Row = MYRow;
        }

        protected override void FuncCalcluteAll()
        {
            if (ItemForm.m_PrjModule.m_PrjStepConstructAndMove.TheGrid == null)
            {
                // With no grid on the step, a temporary grid over a new step object is built only
                // so totals can be aggregated; it is never added to this page.
                BaseTree m_Grid = new BaseTree();
              

                PrjStepConstructAndMove s = new PrjStepConstructAndMove();
                s.TheModule = m_ItemForm.m_PrjModule;
                m_Grid.InitialBaseGrid(null, s);
                m_Grid.UpdateData(true, EngineeListType.ConstructAndMove, null);
                m_Grid.BindData(null);
                // Rows.Fixed is the index of the first non-fixed row, so the cursor starts at the
                // top data row before aggregation.
                m_Grid.Row = m_Grid.Rows.Fixed;
                s.AggreteAllTotalNode();
               
            }
            else
            {
                ItemForm.m_PrjModule.m_PrjStepConstructAndMove.TheGrid.UpdateData(true, null, null);
                ItemForm.m_PrjModule.m_PrjStepConstructAndMove.TheGrid.Row = ItemForm.m_PrjModule.m_PrjStepConstructAndMove.TheGrid.Rows.Fixed;
                ItemForm.m_PrjModule.m_PrjStepConstructAndMove.AggreteAllTotalNode();
                // Focus moves to the step's existing grid after it is refreshed.
                this.ActiveControl = ItemForm.m_PrjModule.m_PrjStepConstructAndMove.TheGrid;
            }
        }

        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                // This page reports exactly one grid.
                BaseGrid[] grids = new BaseGrid[1];
                grids[0] = m_StepGYSConstructAndMove;
                return grids;
            }
        }
    }
}
