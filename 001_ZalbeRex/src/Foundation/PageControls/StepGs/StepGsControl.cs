/*
 * Shows the divisional-estimate tree of the foundation module, one work category at a time.
 * LoadInitial binds the grid to the form's tree setting and the module's Fm_PrjStepGys data, then
 * builds the toolbar and fills the category combo; DataFromSource2UI loads category 1. Changing
 * the combo reloads the grid for the chosen ID. The import button opens the inputModel dialog for
 * the current row and reloads the grid afterwards. LoadInitial and the import button read
 * ItemFormFoundation, so that form must be set before the page loads.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using VbLibrary;
using ZalbeRex;
using ZalbeRex.PageControls;
using ZalbeRex.Foundation;
using ZalbeRex.Foundation.PrjStepGys;


namespace ZalbeRex.Foundation.PageControls.StepGs
{
    /// <summary>
    /// Page for itemised partial estimates. The combo box picks the work category whose rows the
    /// grid shows.
    /// </summary>
    public class StepGsControl : ZalbeRex.PageControls.PageControlBase
    {
        /// <summary>
        /// Public. After LoadInitial its UserData holds cmbStepType.
        /// </summary>
        public BaseTree m_Grid;
        private System.Windows.Forms.Panel pnlInfo;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cmbStepType;
        private System.Windows.Forms.Panel pnlholder;
        private System.Windows.Forms.Button btnInput;
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;

        public StepGsControl()
        {
            //
            // Windows 窗体设计器支持所必需的
            //
            InitializeComponent();
        }

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器
        /// 修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.m_Grid = new BaseTree();
            this.pnlInfo = new System.Windows.Forms.Panel();
            this.pnlholder = new System.Windows.Forms.Panel();
            this.btnInput = new System.Windows.Forms.Button();
            this.cmbStepType = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
            this.pnlholder.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_Grid
            // 
            this.m_Grid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Grid.AutoResize = false;
            this.m_Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAl" +
                "ignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid.ExtendLastCol = true;
            this.m_Grid.GridCaption = "";
            this.m_Grid.GridName = "";
            this.m_Grid.isFresh = false;
            this.m_Grid.Location = new System.Drawing.Point(0, 48);
            this.m_Grid.Name = "m_Grid";
            this.m_Grid.ParentGrid = null;
            this.m_Grid.PrimaryKeyName = "";
            this.m_Grid.Rows.DefaultSize = 18;
            this.m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_Grid.ShowCursor = true;
            this.m_Grid.Size = new System.Drawing.Size(760, 472);
            this.m_Grid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:" +
                "Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{" +
                "BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeC" +
                "olor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:" +
                "Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtota" +
                "l2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:Wh" +
                "ite;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark" +
                ";ForeColor:White;}\t";
            this.m_Grid.TabIndex = 3;
            this.m_Grid.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Grid.UIElement = null;
            this.m_Grid.UserData = null;
            this.m_Grid.UserData2 = null;
            this.m_Grid.UserData3 = null;
            this.m_Grid.UserData4 = null;
            // 
            // pnlInfo
            // 
            this.pnlInfo.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlInfo.Location = new System.Drawing.Point(0, 0);
            this.pnlInfo.Name = "pnlInfo";
            this.pnlInfo.Size = new System.Drawing.Size(760, 24);
            this.pnlInfo.TabIndex = 4;
            // 
            // pnlholder
            // 
            this.pnlholder.Controls.Add(this.btnInput);
            this.pnlholder.Controls.Add(this.cmbStepType);
            this.pnlholder.Controls.Add(this.label1);
            this.pnlholder.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlholder.Location = new System.Drawing.Point(0, 24);
            this.pnlholder.Name = "pnlholder";
            this.pnlholder.Size = new System.Drawing.Size(760, 24);
            this.pnlholder.TabIndex = 2;
            // 
            // btnInput
            // 
            this.btnInput.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnInput.Location = new System.Drawing.Point(328, 0);
            this.btnInput.Name = "btnInput";
            this.btnInput.Size = new System.Drawing.Size(128, 23);
            this.btnInput.TabIndex = 2;
            this.btnInput.Text = "导入其他定额分项";
            this.btnInput.Click += new System.EventHandler(this.btnInput_Click);
            // 
            // cmbStepType
            // 
            this.cmbStepType.Dock = System.Windows.Forms.DockStyle.Left;
            this.cmbStepType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbStepType.Location = new System.Drawing.Point(112, 0);
            this.cmbStepType.Name = "cmbStepType";
            this.cmbStepType.Size = new System.Drawing.Size(192, 20);
            this.cmbStepType.TabIndex = 1;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Left;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 24);
            this.label1.TabIndex = 0;
            this.label1.Text = "分部概算项目分类";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // StepGsControl
            // 
            this.Controls.Add(this.m_Grid);
            this.Controls.Add(this.pnlholder);
            this.Controls.Add(this.pnlInfo);
            this.Name = "StepGsControl";
            this.Size = new System.Drawing.Size(760, 520);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
            this.pnlholder.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// Builds the grid and its toolbar. The combo handler is attached only after the list is
        /// filled, so setting SelectedIndex to 0 there does not trigger a reload.
        /// </summary>
        protected override void LoadInitial()
        {
            Cursor.Current = Cursors.WaitCursor;
            // Needs ItemFormFoundation, which FormItemFoundation sets before adding this page to
            // its tab.
            m_Grid.InitialBaseGrid(ItemFormFoundation.m_PrjTreeSetting,
                                                                    ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjStepGys);
            m_PageName = ZalbeRex.Foundation.Enum.EnumPageName.StepGYS;
            // Gives "分部概算_平台_Grid".
            m_Grid.GridName = m_PageName + "_Grid";
            m_Grid.UIElement = new UI.UIElement(ItemFormFoundation.c1CmdHolderItem);
            // Command names are separated by "|". The same toolbar is also the grid's context menu
            // and is placed in pnlInfo.
            String strCmdExport = "添加|删除|同级插入|下级插入|上移|下移|升级|降级|级别";
            C1.Win.C1Command.C1ToolBar tb = m_Grid.UIElement.CustmerToolBar(strCmdExport);
            m_Grid.GridContextMenu = tb;

            this.pnlInfo.Controls.Add(tb);
            LoadRationSortToComboBox();
            // Lets code that holds the grid reach the category combo.
            m_Grid.UserData = cmbStepType;
            cmbStepType.SelectedIndexChanged += new System.EventHandler(this.cmbStepType_SelectedIndexChanged);
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Loads category 1, which is the ID of the first combo item selected at startup.
        /// </summary>
        protected override void DataFromSource2UI()
        {
            Cursor.Current = Cursors.WaitCursor;
            m_Grid.UpdateData(true, 1,null);
            // Rows.Fixed is the index of the first row below the header rows, so this selects the
            // first data row.
            m_Grid.Row = m_Grid.Rows.Fixed;
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// The IDs 1 to 5 are the values UpdateData receives. Keep the first item at ID 1 so it
        /// matches the initial load.
        /// </summary>
        private void LoadRationSortToComboBox()
        {
            cmbStepType.Items.Add(new CRationSort("建筑工程", 1));
            cmbStepType.Items.Add(new CRationSort("机电设备及安装工程", 2));
            cmbStepType.Items.Add(new CRationSort("金属结构设备及安装工程", 3));
            cmbStepType.Items.Add(new CRationSort("施工临时工程/施工辅助工程", 4));
            cmbStepType.Items.Add(new CRationSort("独立费用", 5));
            cmbStepType.SelectedIndex = 0;
        }

        private void cmbStepType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // The cast holds because LoadRationSortToComboBox adds only CRationSort items.
            CRationSort cRationSort = (CRationSort)cmbStepType.Items[cmbStepType.SelectedIndex];
            m_Grid.UpdateData(true, cRationSort.ID,null);
            // Moves the cursor to the first data row of the reloaded tree.
            m_Grid.Row = m_Grid.Rows.Fixed;
        }

        private void btnInput_Click(object sender, EventArgs e)
        {
            // Number of data rows, not counting header rows. It is taken before the selection
            // check.
            int nRow = m_Grid.Rows.Count - m_Grid.Rows.Fixed;
            // Stops when the grid has no valid selection, so no dialog opens.
            if (!m_Grid.IsSelectionValid()) return;
            CRationSort cRationSort = (CRationSort)cmbStepType.Items[cmbStepType.SelectedIndex];
            // The current row's tree code is passed to the dialog, which imports items under that
            // row.
            String treeCode = m_Grid[m_Grid.Row, m_Grid.ColFixed + PrjStepGysCols.colTreeCode].ToString();

            // The category ID becomes the dialog's step class, and nRow becomes its totalRows.
            Foundation.Dialog.StepGys.inputModel theModel = new Dialog.StepGys.inputModel(treeCode, cRationSort.ID, nRow);
            // Set after construction and before showing: the setter fills the ration book list and
            // loads the first book's templates.
            theModel.TheModule = ItemFormFoundation.m_PrjModuleFoundation;
            theModel.ShowDialog();
            // The grid is reloaded whether the dialog was confirmed or cancelled, as its result is
            // not checked.
            m_Grid.UpdateData(true, null, null);
            m_Grid.Row = m_Grid.Rows.Fixed;
        }



    }
}
