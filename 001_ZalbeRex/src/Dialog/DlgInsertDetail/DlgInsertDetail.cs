/*
 * Presents a modal picker where the user double-clicks items from tabbed lists and collects them
 * into selectedTable, which the caller reads through TheSelectedTable. The tabs cover labour,
 * materials, machines, mixes, semi prices, foundation and append rations, and sub-prices. A caller
 * gets an instance from TheDialog and sets SelectFlag, RationSort, m_Filter and the page and
 * column options. It then sets TheModule, whose Connection setter builds every picker and the
 * table's columns, and finally calls ShowDialog. Each pick keeps the picker's grid Row in its
 * UserData column and hides that row; removing the pick shows the row again, and OK replaces
 * UserData with that row's own UserData. The ration picker and its data objects are static and
 * shared by every instance.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex;
using ZalbeRex.Function;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using VbLibrary;
using System.Text;

namespace ZalbeRex.Dialog.DlgInsertDetail
{
    /// <summary>
    /// DlgInsertDetail 的摘要说明。
    /// </summary>
    public class DlgInsertDetail : BaseForm
    {
        /// <summary>
        /// Stores whether OK should be enabled. The constructor copies the field into
        /// ButtonOk.Enabled once, at construction time, so assigning this property later changes
        /// only the field.
        /// </summary>
        public bool OKenbaled
        {
            get
            {
                return _OKenbaled;
            }
            set
            {
                _OKenbaled = value;
            }
        }

        /// <summary>
        /// -1 means ShowDialog leaves the tab selection alone. Any other value is used as an index
        /// into the tabs that remain after PageVisible. The values 1 and 2 also trigger a code
        /// search in the material or machine grid when gljcode_Like is not empty.
        /// </summary>
        private int _gljtype = -1;
        /// <summary>
        /// In replace mode this is compared, trimmed and lower-cased, with a material's unit to
        /// decide whether its prices are converted between t and kg.
        /// </summary>
        private string _unitCode = "";
        public string unitCode
        {
            get { return _unitCode; }
            set { _unitCode = value; }
        }
        /// <summary>
        /// Both flags steer MaterialGrid_DoubleClick. _isComp suppresses the default t-to-kg
        /// conversion outside replace mode. _isMachine makes replace mode convert t to kg
        /// regardless of unitCode.
        /// </summary>
        public bool _isComp = false;
        public bool _isMachine = false;

        /// <summary>
        /// Code text that ShowDialog looks for in the material or machine grid; an empty string
        /// means no search is made.
        /// </summary>
        private string _gljcode_Like = "";

        public int gljtype
        {
            get { return _gljtype; }
            set { _gljtype = value; }
        }

        public string gljcode_Like
        {
            get { return _gljcode_Like; }
            set { _gljcode_Like = value; }
        }
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Row filter expression applied to the material list's DefaultView while the Connection
        /// setter runs, so it has to be filled before TheModule is set. An empty builder leaves the
        /// list unfiltered.
        /// </summary>
        public StringBuilder m_Filter
        {
            get { return _Filter; }
            set { _Filter = value; }
        }

        private StringBuilder _Filter = new StringBuilder();



        /// <summary>
        /// A separate instance created when the type is first used; TheDialog does not hand this
        /// one out.
        /// </summary>
        public static DlgInsertDetail _TheDialog = new DlgInsertDetail();


        /// <summary>
        /// Returns a new dialog on every read, so each caller configures and shows its own instance
        /// with its own pickers and selectedTable.
        /// </summary>
        public static DlgInsertDetail TheDialog
        {
            get
            {
                return new DlgInsertDetail();
            }
        }

        private bool _OKenbaled = true;		//是否使OK按钮可用
        private decimal _OldAmount = 1;
        #region 构造函数
        /// <summary>
        /// The picker controls below belong to this instance; the Connection setter fills them and
        /// places them on the tab pages.
        /// </summary>
        SqlConnection _conn = null;
        ManualSelect manualCtrl = new ManualSelect();
        MaterialSelect materialCtrl = new MaterialSelect();
        MachineSelect machineCtrl = new MachineSelect();
        AppendSelect appendCtrl = new AppendSelect();
        SubpriceSelect subPriceSelect = new SubpriceSelect();
        SemiPriceSelect semiPriceSelect = new SemiPriceSelect();
        SemiInsertSelect semiinsertPriceSelect = new SemiInsertSelect();
        AssortSelect assortSelect = new AssortSelect();
        /// <summary>
        /// These are static, so the chapter tree, the ration list and the FoundationRationSelect
        /// built from them are shared by all dialogs. Only the first dialog to set TheModule builds
        /// them, using that dialog's module.
        /// </summary>
        private static PrjRationChapter theChap = new PrjRationChapter();
        private static PrjRation theRation = new PrjRation();
        private static FoundationRationSelect rationSelect = null;
        /// <summary>
        /// Private, so instances come only from TheDialog or _TheDialog.
        /// </summary>
        private DlgInsertDetail()
        {
            InitializeComponent();

            m_SelectedGrid.Cols[0].Width = 16;
            ButtonOk.Enabled = _OKenbaled;
        }

        PrjManual manualAcc = null;
        PrjMaterialDetail material = null;
        PrjMachineMain machine = null;
        PrjAppend append = null;
        /// <summary>
        /// Holds the picks. Its columns are added by the Connection setter, and each row's UserData
        /// carries the source grid Row until ButtonOk_Click replaces it.
        /// </summary>
        System.Data.DataTable selectedTable = new DataTable();

        /// <summary>
        /// Read after ShowDialog returns. ShowDialog empties the table before showing, so it holds
        /// only the picks from the latest showing.
        /// </summary>
        public DataTable TheSelectedTable
        {
            get
            {
                return selectedTable;
            }
        }


        #endregion

        #region clean up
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
        #endregion

        #region windows designer

        /// <summary>
        /// Write-only bit mask of ShowPageFlag values. All nine pages are first re-added in a fixed
        /// order, then each page whose bit is clear is removed. For example, Manual|Meterial leaves
        /// only the labour and material tabs, in that order. A value of -1 keeps whatever tabs are
        /// present. gljtype is later applied as an index into the tabs left here.
        /// </summary>
        public int PageVisible
        {
            set
            {
                if (value == -1)
                    return;

                MagicTab.TabPages.Clear();
                MagicTab.TabPages.Add(PageManual);
                MagicTab.TabPages.Add(PageMaterial);
                MagicTab.TabPages.Add(PageMachine);
                MagicTab.TabPages.Add(PageAssort);
                MagicTab.TabPages.Add(PageSemi);
                MagicTab.TabPages.Add(pageFoundationRation);
                MagicTab.TabPages.Add(pageAppendRation);
                MagicTab.TabPages.Add(pageSubPrice);
                MagicTab.TabPages.Add(PageOther);
                if ((value & ShowPageFlag.Manual) == 0)
                    MagicTab.TabPages.Remove(PageManual);

                if ((value & ShowPageFlag.Meterial) == 0)
                    MagicTab.TabPages.Remove(PageMaterial);


                if ((value & ShowPageFlag.Machine) == 0)
                    MagicTab.TabPages.Remove(PageMachine);

                if ((value & ShowPageFlag.Assort) == 0)
                    MagicTab.TabPages.Remove(PageAssort);

                if ((value & ShowPageFlag.Semi) == 0)
                    MagicTab.TabPages.Remove(PageSemi);


                if ((value & ShowPageFlag.FoundationRation) == 0)
                    MagicTab.TabPages.Remove(pageFoundationRation);

                if ((value & ShowPageFlag.AppendRation) == 0)
                    MagicTab.TabPages.Remove(pageAppendRation);

                if ((value & ShowPageFlag.SubPrice) == 0)
                    MagicTab.TabPages.Remove(pageSubPrice);

                if ((value & ShowPageFlag.Other) == 0)
                    MagicTab.TabPages.Remove(PageOther);

            }//End Set
        }//End PageVisible Property

        /// <summary>
        /// When true, every new pick first clears all selected rows, so at most one item, or one
        /// ration's expansion, remains. Removing rows by double-click or with the Remove button is
        /// blocked.
        /// </summary>
        public bool IsReplace = false;
        /// <summary>
        /// Copied onto the shared ration picker by the Connection setter, so it has to be set
        /// before TheModule.
        /// </summary>
        public CRationSort RationSort = null;

        /// <summary>
        /// Passed to UpdateData of the labour, material, machine and append grids in the Connection
        /// setter. Its gljCode fills parentGljCode for most picks. Set it before TheModule.
        /// </summary>
        private StructForSelect _StructForSelect;
        public StructForSelect SelectFlag
        {
            get { return _StructForSelect; }
            set { _StructForSelect = value; }
        }

        /// <summary>
        /// Hides selected-grid columns by index by setting their width to zero. Only false flags
        /// change anything, so a true flag never shows a column that is already hidden.
        /// </summary>
        public StructSelectedColsFilter SelectedColsFilter
        {
            set
            {
                if (!value.ShowID)
                    m_SelectedGrid.Cols[2].Width = 0;

                if (!value.ShowName)
                    m_SelectedGrid.Cols[3].Width = 0;

                if (!value.ShowUnit)
                    m_SelectedGrid.Cols[4].Width = 0;

                if (!value.ShowPrice)
                    m_SelectedGrid.Cols[5].Width = 0;


                if (!value.ShowAmount)
                    m_SelectedGrid.Cols[7].Width = 0;

                if (!value.ShowType)
                    m_SelectedGrid.Cols[8].Width = 0;


                if (!value.ShowEdrl)
                    m_SelectedGrid.Cols[9].Width = 0;
            }
        }


        /// <summary>
        /// Setting TheModule also runs the Connection setter, which builds all pickers and adds the
        /// selected table's columns. A DataTable rejects a second column with the same name, so
        /// this is set once per dialog.
        /// </summary>
        PrjModule _TheModule = null;
        public PrjModule TheModule
        {
            get { return _TheModule; }

            set
            {
                _TheModule = value;
                Connection = value.Connection;
            }
        }

        /// <summary>
        /// Builds each picker in turn: a data-access object bound to _TheModule, then
        /// InitialBaseGrid, UpdateData and BindData, editing switched off, and the control docked
        /// onto its tab page. It then wires the double-click handlers and creates the selected
        /// table's columns. It reads SelectFlag, _Filter and RationSort, which must already be set.
        /// </summary>
        SqlConnection Connection
        {
            get { return _conn; }

            set
            {
                _conn = value;
                manualAcc = new PrjManual();
                manualAcc.GridCaption = "编号|名称|Spell|单位|单价|基价|备注";
                // _TheModule was assigned by the TheModule setter before this setter runs, and the
                // data objects created here take it as their module.
                manualAcc.TheModule = _TheModule;
                manualCtrl.GridManual.InitialBaseGrid(null, manualAcc);
                manualCtrl.GridManual.UpdateData(true, this.SelectFlag);
                manualCtrl.GridManual.BindData(null);
                manualCtrl.Dock = DockStyle.Fill;

                for (int i = 0; i < manualCtrl.GridManual.Cols.Count; i++)
                {
                    manualCtrl.GridManual.Cols[i].AllowEditing = false;
                }

                PageManual.Controls.Add(manualCtrl);


                material = new PrjMaterialDetail();
                material.GridCaption = "代号|名称|Spell|单位|价格|基价|是否主材|备注";
                material.TheModule = _TheModule;
                materialCtrl.MaterialGrid.InitialBaseGrid(null, material);
                materialCtrl.MaterialGrid.UpdateData(true, this.SelectFlag);
                materialCtrl.MaterialGrid.BindData(null);

                // The material grid's DataSource is cast to DataTable so the filter can be applied
                // on its default view.
                DataTable dt = (DataTable)materialCtrl.MaterialGrid.DataSource;
                if (_Filter.Length > 0)
                    dt.DefaultView.RowFilter = _Filter.ToString();

                materialCtrl.Dock = DockStyle.Fill;

                for (int i = 0; i < materialCtrl.MaterialGrid.Cols.Count; i++)
                {
                    materialCtrl.MaterialGrid.Cols[i].AllowEditing = false;
                }

                PageMaterial.Controls.Add(materialCtrl);


                machine = new PrjMachineMain();
                machine.GridCaption = "代号|名称|Spell|单位|GGMC|规格|预算价格|基价|备注";
                machine.TheModule = _TheModule;
                machineCtrl.MachineGrid.InitialBaseGrid(null, machine);
                machineCtrl.MachineGrid.UpdateData(true, this.SelectFlag);
                machineCtrl.MachineGrid.BindData(null);
                machineCtrl.Dock = DockStyle.Fill;

                for (int i = 0; i < machineCtrl.MachineGrid.Cols.Count; i++)
                {
                    machineCtrl.MachineGrid.Cols[i].AllowEditing = false;
                }

                PageMachine.Controls.Add(machineCtrl);

                append = new PrjAppend();
                append.TheModule = _TheModule;
                appendCtrl.m_GridAppend.InitialBaseGrid(null, append);
                appendCtrl.m_GridAppend.UpdateData(true, this.SelectFlag);
                appendCtrl.m_GridAppend.BindData(null);
                appendCtrl.Dock = DockStyle.Fill;

                for (int i = 0; i < appendCtrl.m_GridAppend.Cols.Count; i++)
                {
                    appendCtrl.m_GridAppend.Cols[i].AllowEditing = false;
                }

                pageAppendRation.Controls.Add(appendCtrl);


                // Built only once per process because the field is static. Later dialogs skip this
                // block and reuse the same control and the data already loaded into it.
                if (null == rationSelect)
                {
                    rationSelect = new FoundationRationSelect();
                    theChap.TheModule = _TheModule;
                    rationSelect.m_TreeChapter.InitialBaseGrid(null, theChap);
                    // Unlike the labour, material, machine and append grids, the chapter tree is
                    // loaded with int.MinValue instead of SelectFlag.
                    rationSelect.m_TreeChapter.UpdateData(true, int.MinValue);
                    rationSelect.TxtContent = this.TxtContext;

                    theRation.TheModule = _TheModule;
                    rationSelect.m_GridDetail.InitialBaseGrid(null, theRation);
                    rationSelect.m_GridDetail.UpdateData(true);
                    rationSelect.m_GridDetail.BindData(null);
                    rationSelect.m_TreeChapter.BindData(null);
                    rationSelect.Dock = DockStyle.Fill;

                    // Only the fixed columns of the chapter tree are locked here, whereas the
                    // other pickers lock every column.
                    for (int i = 0; i < rationSelect.m_TreeChapter.ColFixed; i++)
                    {
                        rationSelect.m_TreeChapter.Cols[i].AllowEditing = false;
                    }
                }
                // Reassigned every time, so the shared picker uses the ration sort of the dialog
                // configured most recently.
                rationSelect.RationSort = this.RationSort;

                // Adding the shared control to this page makes this page its parent, which takes
                // it off any earlier dialog's page.
                pageFoundationRation.Controls.Add(rationSelect);



                PrjSubPrice prjSubPrice = new PrjSubPrice();
                prjSubPrice.TheModule = _TheModule;
                subPriceSelect.m_GridSubprice.InitialBaseGrid(null, prjSubPrice);
                subPriceSelect.m_GridSubprice.UpdateData(true);
                subPriceSelect.m_GridSubprice.BindData(null);
                // These four pickers lock editing on the whole grid rather than column by column.
                subPriceSelect.m_GridSubprice.AllowEditing = false;
                subPriceSelect.Dock = DockStyle.Fill;
                pageSubPrice.Controls.Add(subPriceSelect);

                PrjSemiPrice prjSemiPrice = new PrjSemiPrice();
                prjSemiPrice.TheModule = _TheModule;
                semiPriceSelect.m_GridSemiPrice.InitialBaseGrid(null, prjSemiPrice);
                semiPriceSelect.m_GridSemiPrice.UpdateData(true);
                semiPriceSelect.m_GridSemiPrice.BindData(null);
                semiPriceSelect.m_GridSemiPrice.AllowEditing = false;
                semiPriceSelect.Dock = DockStyle.Fill;
                PageSemi.Controls.Add(semiPriceSelect);

                PrjSemiInsertPrice prjSemiInsertPrice = new PrjSemiInsertPrice();
                prjSemiInsertPrice.TheModule = _TheModule;
                semiinsertPriceSelect.SemiInsertGrid.InitialBaseGrid(null, prjSemiInsertPrice);
                semiinsertPriceSelect.SemiInsertGrid.UpdateData(true);
                semiinsertPriceSelect.SemiInsertGrid.BindData(null);
                semiinsertPriceSelect.SemiInsertGrid.AllowEditing = false;
                semiinsertPriceSelect.Dock = DockStyle.Fill;
                PageOther.Controls.Add(semiinsertPriceSelect);



                PrjAssort prjAssort = new PrjAssort();
                prjAssort.GridCaption = "treeid|treecode|code|代号|名称|Spell|单位|比例|预算单价|基价|备注|ToPrinter";
                prjAssort.TheModule = _TheModule;

                assortSelect.m_GridAssort.InitialBaseGrid(null, prjAssort);
                assortSelect.m_GridAssort.UpdateData(true);
                assortSelect.m_GridAssort.BindData(null);
                assortSelect.m_GridAssort.AllowEditing = false;
                assortSelect.Dock = DockStyle.Fill;
                PageAssort.Controls.Add(assortSelect);



                // These handlers are added with += on this dialog's own picker controls, which no
                // other dialog uses.
                manualCtrl.GridManual.DoubleClick += new EventHandler(GridManual_DoubleClick);
                materialCtrl.MaterialGrid.DoubleClick += new EventHandler(MaterialGrid_DoubleClick);
                machineCtrl.MachineGrid.DoubleClick += new EventHandler(MachineGrid_DoubleClick);
                // The ration picker takes a single delegate by assignment, so its double-clicks go
                // to the dialog whose Connection setter ran last.
                rationSelect.funcGridDetail_DoubleClick =
                    new FuncGridDetail_DoubleClick(m_GridDetail_DoubleClick);
                appendCtrl.m_GridAppend.DoubleClick += new EventHandler(m_GridAppend_DoubleClick);
                subPriceSelect.m_GridSubprice.DoubleClick +=
                    new EventHandler(m_GridSubprice_DoubleClick);
                semiPriceSelect.m_GridSemiPrice.DoubleClick +=
                    new EventHandler(m_GridSemiPrice_DoubleClick);
                assortSelect.m_GridAssort.DoubleClick +=
                    new EventHandler(m_GridAssort_DoubleClick);
                semiinsertPriceSelect.SemiInsertGrid.DoubleClick +=
                    new EventHandler(SemiInsertGrid_DoubleClick);

                // BeforeEdit checks edits in the selected grid, and a double-click there removes a
                // pick.
                m_SelectedGrid.BeforeEdit
                    += new RowColEventHandler(m_SelectedGrid_BeforeEdit);
                m_SelectedGrid.DoubleClick += new EventHandler(m_SelectedGrid_DoubleClick);


                #region make datatable

                // Column layout: parentGljCode, the displayed code, name, unit, price, quantity,
                // type and capacity columns, then GljType, UserData and treeid. UserData holds the
                // picker's grid Row and is later replaced by that Row's own UserData. treeid is
                // filled only for foundation ration picks.
                DataColumn parentGLJCol = new DataColumn("parentGljCode",
                    Type.GetType("System.String"), "");
                selectedTable.Columns.Add(parentGLJCol);

                DataColumn codeCol = new DataColumn("代号",
                    Type.GetType("System.String"), "");
                selectedTable.Columns.Add(codeCol);

                DataColumn nameCol = new DataColumn("名称",
                    Type.GetType("System.String"), "");
                selectedTable.Columns.Add(nameCol);

                DataColumn unitCol = new DataColumn("单位",
                    Type.GetType("System.String"), "");
                selectedTable.Columns.Add(unitCol);

                DataColumn priceCol = new DataColumn("预算单价",
                    Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(priceCol);

                DataColumn limitPriceCol = new DataColumn("基价",
                    Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(limitPriceCol);


                DataColumn amountCol = new DataColumn("数量",
                    Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(amountCol);

                DataColumn typeCol = new DataColumn("类型",
                    Type.GetType("System.Int32"), "");
                selectedTable.Columns.Add(typeCol);

                DataColumn edrl = new DataColumn("额定容量",
                    Type.GetType("System.Decimal"), "");
                selectedTable.Columns.Add(edrl);

                DataColumn gljType = new DataColumn("GljType",
                    Type.GetType("System.Int32"), "");
                selectedTable.Columns.Add(gljType);

                DataColumn generalUserData = new DataColumn("UserData",
                    Type.GetType("System.Object"), "");
                selectedTable.Columns.Add(generalUserData);

                DataColumn treeidCol = new DataColumn("treeid",
                    Type.GetType("System.Int32"), "");
                selectedTable.Columns.Add(treeidCol);

                #endregion

                // The caption lists twelve names, one per table column in the same order.
                m_SelectedGrid.GridCaption =
                    "parentGljCode|代号|名称|单位|预算单价|基价|数量|Type|EDRL|GljType|UserData|treeid";
                m_SelectedGrid.GridName = this.Name + "已选表格";

                m_SelectedGrid.BindData(selectedTable);

                // 数量 and 类型 are not locked, so those are the visible cells the user can change; 类型
                // displays text through the fee-kind map.
                m_SelectedGrid.Cols["代号"].AllowEditing = false;
                m_SelectedGrid.Cols["名称"].AllowEditing = false;
                m_SelectedGrid.Cols["单位"].AllowEditing = false;

                m_SelectedGrid.Cols["预算单价"].AllowEditing = false;
                m_SelectedGrid.Cols["基价"].AllowEditing = false;
                m_SelectedGrid.Cols["类型"].DataMap = FetchFeeSort.TheFeeKindDefine.dic;

                m_SelectedGrid.Cols["额定容量"].AllowEditing = false;
                m_SelectedGrid.Cols["GljType"].AllowEditing = false;
                // Bookkeeping columns are hidden by giving them zero width.
                m_SelectedGrid.Cols["parentGljCode"].Width = 0;
                m_SelectedGrid.Cols["UserData"].Width = 0;
                m_SelectedGrid.Cols["GljType"].Width = 0;
                m_SelectedGrid.Cols["treeid"].Width = 0;

            }
        }

        #region Code generated by the Windows Form Designer
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel PanelBottom;
        internal System.Windows.Forms.Button ButtonUnSel;
        internal System.Windows.Forms.Button ButtonOk;
        internal System.Windows.Forms.Button ButtonCancel;
        private BaseGrid m_SelectedGrid;
        private Panel panel1;
        internal Button ButtonSel;
        internal Crownwood.Magic.Controls.TabControl MagicTab;
        private Crownwood.Magic.Controls.TabPage pageFoundationRation;
        private Crownwood.Magic.Controls.TabPage PageManual;
        private Crownwood.Magic.Controls.TabPage PageMaterial;
        private Crownwood.Magic.Controls.TabPage PageMachine;
        private Crownwood.Magic.Controls.TabPage PageAssort;
        private Crownwood.Magic.Controls.TabPage pageSubPrice;
        private Crownwood.Magic.Controls.TabPage PageSemi;
        private System.Windows.Forms.Panel PanelTop;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private Crownwood.Magic.Controls.TabPage pageAppendRation;
        internal System.Windows.Forms.Label LabelFind;
        private System.Windows.Forms.GroupBox groupBox1;
        internal System.Windows.Forms.TextBox txtResult;
        internal System.Windows.Forms.CheckBox CheckBoxSoSo;
        internal System.Windows.Forms.CheckBox CheckBoxBig0;
        private Crownwood.Magic.Controls.TabPage PageOther;
        private TextBox TxtContext;
        private CheckBox ckbNotGGXH;






        /// <summary>
        /// Designer layout: the tabbed pickers and the search panel on top, a splitter, then the
        /// selected grid with Remove, OK and Cancel below. Cancel closes the form through
        /// DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgInsertDetail));
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.PanelBottom = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.m_SelectedGrid = new BaseGrid();
            this.ButtonUnSel = new System.Windows.Forms.Button();
            this.panel5 = new System.Windows.Forms.Panel();
            this.ckbNotGGXH = new System.Windows.Forms.CheckBox();
            this.ButtonOk = new System.Windows.Forms.Button();
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.TxtContext = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.LabelFind = new System.Windows.Forms.Label();
            this.txtResult = new System.Windows.Forms.TextBox();
            this.CheckBoxBig0 = new System.Windows.Forms.CheckBox();
            this.CheckBoxSoSo = new System.Windows.Forms.CheckBox();
            this.ButtonSel = new System.Windows.Forms.Button();
            this.MagicTab = new Crownwood.Magic.Controls.TabControl();
            this.PageManual = new Crownwood.Magic.Controls.TabPage();
            this.PageMaterial = new Crownwood.Magic.Controls.TabPage();
            this.PageMachine = new Crownwood.Magic.Controls.TabPage();
            this.PageAssort = new Crownwood.Magic.Controls.TabPage();
            this.PageSemi = new Crownwood.Magic.Controls.TabPage();
            this.pageFoundationRation = new Crownwood.Magic.Controls.TabPage();
            this.pageAppendRation = new Crownwood.Magic.Controls.TabPage();
            this.pageSubPrice = new Crownwood.Magic.Controls.TabPage();
            this.PageOther = new Crownwood.Magic.Controls.TabPage();
            this.PanelTop = new System.Windows.Forms.Panel();
            this.PanelBottom.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_SelectedGrid)).BeginInit();
            this.panel5.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.PanelTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 408);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(816, 4);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // PanelBottom
            // 
            this.PanelBottom.Controls.Add(this.panel2);
            this.PanelBottom.Controls.Add(this.panel5);
            this.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PanelBottom.Location = new System.Drawing.Point(0, 412);
            this.PanelBottom.Name = "PanelBottom";
            this.PanelBottom.Size = new System.Drawing.Size(816, 154);
            this.PanelBottom.TabIndex = 3;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel4);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(816, 122);
            this.panel2.TabIndex = 14;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.m_SelectedGrid);
            this.panel4.Controls.Add(this.ButtonUnSel);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(816, 122);
            this.panel4.TabIndex = 15;
            // 
            // m_SelectedGrid
            // 
            this.m_SelectedGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_SelectedGrid.AutoResize = false;
            this.m_SelectedGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFi" +
                "xed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SelectedGrid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_SelectedGrid.ExtendLastCol = true;
            this.m_SelectedGrid.GridCaption = "";
            this.m_SelectedGrid.GridName = "";
            this.m_SelectedGrid.isFresh = false;
            this.m_SelectedGrid.Location = new System.Drawing.Point(0, 0);
            this.m_SelectedGrid.Name = "m_SelectedGrid";
            this.m_SelectedGrid.ParentGrid = null;
            this.m_SelectedGrid.PrimaryKeyName = "";
            this.m_SelectedGrid.Rows.DefaultSize = 18;
            this.m_SelectedGrid.ShowCursor = true;
            this.m_SelectedGrid.Size = new System.Drawing.Size(664, 116);
            this.m_SelectedGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColo" +
                "r:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" +
                "\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{" +
                "BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tE" +
                "mptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{Ba" +
                "ckColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:Whit" +
                "e;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:Cont" +
                "rolDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}" +
                "\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:Control" +
                "DarkDark;ForeColor:White;}\t";
            this.m_SelectedGrid.TabIndex = 13;
            this.m_SelectedGrid.UIElement = null;
            this.m_SelectedGrid.UserData = null;
            this.m_SelectedGrid.UserData2 = null;
            this.m_SelectedGrid.UserData3 = null;
            this.m_SelectedGrid.UserData4 = null;
            // 
            // ButtonUnSel
            // 
            this.ButtonUnSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonUnSel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonUnSel.Location = new System.Drawing.Point(712, 32);
            this.ButtonUnSel.Name = "ButtonUnSel";
            this.ButtonUnSel.Size = new System.Drawing.Size(90, 23);
            this.ButtonUnSel.TabIndex = 6;
            this.ButtonUnSel.Text = "移除(&U)";
            this.ButtonUnSel.Click += new System.EventHandler(this.ButtonRemove_Click);
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.ckbNotGGXH);
            this.panel5.Controls.Add(this.ButtonOk);
            this.panel5.Controls.Add(this.ButtonCancel);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel5.Location = new System.Drawing.Point(0, 122);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(816, 32);
            this.panel5.TabIndex = 15;
            // 
            // ckbNotGGXH
            // 
            this.ckbNotGGXH.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckbNotGGXH.Location = new System.Drawing.Point(312, 8);
            this.ckbNotGGXH.Name = "ckbNotGGXH";
            this.ckbNotGGXH.Size = new System.Drawing.Size(160, 24);
            this.ckbNotGGXH.TabIndex = 12;
            this.ckbNotGGXH.Text = "不按照规格型号选择定额";
            this.ckbNotGGXH.Visible = false;
            // 
            // ButtonOk
            // 
            this.ButtonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonOk.Location = new System.Drawing.Point(504, 7);
            this.ButtonOk.Name = "ButtonOk";
            this.ButtonOk.Size = new System.Drawing.Size(94, 23);
            this.ButtonOk.TabIndex = 10;
            this.ButtonOk.Text = "确定(&O)";
            this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonCancel.Location = new System.Drawing.Point(640, 7);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(90, 23);
            this.ButtonCancel.TabIndex = 11;
            this.ButtonCancel.Text = "取消(&C)";
            this.ButtonCancel.Click += new System.EventHandler(this.ButtonCancel_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.TxtContext);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.ButtonSel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel1.Location = new System.Drawing.Point(664, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(152, 408);
            this.panel1.TabIndex = 16;
            // 
            // TxtContext
            // 
            this.TxtContext.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TxtContext.BackColor = System.Drawing.SystemColors.Control;
            this.TxtContext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.TxtContext.Location = new System.Drawing.Point(8, 136);
            this.TxtContext.Multiline = true;
            this.TxtContext.Name = "TxtContext";
            this.TxtContext.ReadOnly = true;
            this.TxtContext.Size = new System.Drawing.Size(136, 232);
            this.TxtContext.TabIndex = 21;
            this.TxtContext.Text = "";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.LabelFind);
            this.groupBox1.Controls.Add(this.txtResult);
            this.groupBox1.Controls.Add(this.CheckBoxBig0);
            this.groupBox1.Controls.Add(this.CheckBoxSoSo);
            this.groupBox1.Location = new System.Drawing.Point(8, 16);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(128, 112);
            this.groupBox1.TabIndex = 19;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "查询";
            // 
            // LabelFind
            // 
            this.LabelFind.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.LabelFind.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LabelFind.Location = new System.Drawing.Point(16, 16);
            this.LabelFind.Name = "LabelFind";
            this.LabelFind.Size = new System.Drawing.Size(54, 12);
            this.LabelFind.TabIndex = 16;
            this.LabelFind.Text = "关键字:";
            this.LabelFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtResult
            // 
            this.txtResult.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtResult.Location = new System.Drawing.Point(16, 32);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(83, 21);
            this.txtResult.TabIndex = 17;
            this.txtResult.Text = "";
            this.txtResult.TextChanged += new System.EventHandler(this.FilterChanged);
            // 
            // CheckBoxBig0
            // 
            this.CheckBoxBig0.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.CheckBoxBig0.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxBig0.Location = new System.Drawing.Point(16, 64);
            this.CheckBoxBig0.Name = "CheckBoxBig0";
            this.CheckBoxBig0.Size = new System.Drawing.Size(93, 19);
            this.CheckBoxBig0.TabIndex = 15;
            this.CheckBoxBig0.Text = "只显示单价>0";
            this.CheckBoxBig0.CheckedChanged += new System.EventHandler(this.FilterChanged);
            // 
            // CheckBoxSoSo
            // 
            this.CheckBoxSoSo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.CheckBoxSoSo.Checked = true;
            this.CheckBoxSoSo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.CheckBoxSoSo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CheckBoxSoSo.Location = new System.Drawing.Point(16, 88);
            this.CheckBoxSoSo.Name = "CheckBoxSoSo";
            this.CheckBoxSoSo.Size = new System.Drawing.Size(75, 19);
            this.CheckBoxSoSo.TabIndex = 18;
            this.CheckBoxSoSo.Text = "模糊查询";
            this.CheckBoxSoSo.CheckedChanged += new System.EventHandler(this.FilterChanged);
            // 
            // ButtonSel
            // 
            this.ButtonSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.ButtonSel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonSel.Location = new System.Drawing.Point(48, 376);
            this.ButtonSel.Name = "ButtonSel";
            this.ButtonSel.Size = new System.Drawing.Size(90, 23);
            this.ButtonSel.TabIndex = 13;
            this.ButtonSel.Text = "选择(&E)";
            this.ButtonSel.Visible = false;
            this.ButtonSel.Click += new System.EventHandler(this.ButtonSel_Click);
            // 
            // MagicTab
            // 
            this.MagicTab.BoldSelectedPage = true;
            this.MagicTab.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MagicTab.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.MagicTab.Location = new System.Drawing.Point(0, 0);
            this.MagicTab.Name = "MagicTab";
            this.MagicTab.PositionTop = true;
            this.MagicTab.SelectedIndex = 0;
            this.MagicTab.SelectedTab = this.PageManual;
            this.MagicTab.Size = new System.Drawing.Size(664, 408);
            this.MagicTab.TabIndex = 11;
            this.MagicTab.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PageManual,
            this.PageMaterial,
            this.PageMachine,
            this.PageAssort,
            this.PageSemi,
            this.pageFoundationRation,
            this.pageAppendRation,
            this.pageSubPrice,
            this.PageOther});
            this.MagicTab.SelectionChanged += new System.EventHandler(this.MagicTab_SelectionChanged);
            // 
            // PageManual
            // 
            this.PageManual.Location = new System.Drawing.Point(0, 0);
            this.PageManual.Name = "PageManual";
            this.PageManual.Size = new System.Drawing.Size(664, 383);
            this.PageManual.TabIndex = 0;
            this.PageManual.Title = "人工列表";
            // 
            // PageMaterial
            // 
            this.PageMaterial.Location = new System.Drawing.Point(0, 0);
            this.PageMaterial.Name = "PageMaterial";
            this.PageMaterial.Selected = false;
            this.PageMaterial.Size = new System.Drawing.Size(664, 383);
            this.PageMaterial.TabIndex = 1;
            this.PageMaterial.Title = "材料列表";
            // 
            // PageMachine
            // 
            this.PageMachine.Location = new System.Drawing.Point(0, 0);
            this.PageMachine.Name = "PageMachine";
            this.PageMachine.Selected = false;
            this.PageMachine.Size = new System.Drawing.Size(664, 383);
            this.PageMachine.TabIndex = 3;
            this.PageMachine.Title = "机械列表";
            // 
            // PageAssort
            // 
            this.PageAssort.Location = new System.Drawing.Point(0, 0);
            this.PageAssort.Name = "PageAssort";
            this.PageAssort.Selected = false;
            this.PageAssort.Size = new System.Drawing.Size(664, 383);
            this.PageAssort.TabIndex = 2;
            this.PageAssort.Title = "配合比";
            // 
            // PageSemi
            // 
            this.PageSemi.Location = new System.Drawing.Point(0, 0);
            this.PageSemi.Name = "PageSemi";
            this.PageSemi.Selected = false;
            this.PageSemi.Size = new System.Drawing.Size(664, 383);
            this.PageSemi.TabIndex = 4;
            this.PageSemi.Title = "中间单价";
            // 
            // pageFoundationRation
            // 
            this.pageFoundationRation.Location = new System.Drawing.Point(0, 0);
            this.pageFoundationRation.Name = "pageFoundationRation";
            this.pageFoundationRation.Selected = false;
            this.pageFoundationRation.Size = new System.Drawing.Size(664, 383);
            this.pageFoundationRation.TabIndex = 6;
            this.pageFoundationRation.Title = "基础定额";
            // 
            // pageAppendRation
            // 
            this.pageAppendRation.Location = new System.Drawing.Point(0, 0);
            this.pageAppendRation.Name = "pageAppendRation";
            this.pageAppendRation.Selected = false;
            this.pageAppendRation.Size = new System.Drawing.Size(664, 383);
            this.pageAppendRation.TabIndex = 7;
            this.pageAppendRation.Title = "补充定额";
            // 
            // pageSubPrice
            // 
            this.pageSubPrice.Location = new System.Drawing.Point(0, 0);
            this.pageSubPrice.Name = "pageSubPrice";
            this.pageSubPrice.Selected = false;
            this.pageSubPrice.Size = new System.Drawing.Size(664, 383);
            this.pageSubPrice.TabIndex = 8;
            this.pageSubPrice.Title = "子单价";
            // 
            // PageOther
            // 
            this.PageOther.Location = new System.Drawing.Point(0, 0);
            this.PageOther.Name = "PageOther";
            this.PageOther.Selected = false;
            this.PageOther.Size = new System.Drawing.Size(664, 383);
            this.PageOther.TabIndex = 5;
            this.PageOther.Title = "中间单价(定额)";
            // 
            // PanelTop
            // 
            this.PanelTop.Controls.Add(this.MagicTab);
            this.PanelTop.Controls.Add(this.panel1);
            this.PanelTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelTop.Location = new System.Drawing.Point(0, 0);
            this.PanelTop.Name = "PanelTop";
            this.PanelTop.Size = new System.Drawing.Size(816, 408);
            this.PanelTop.TabIndex = 0;
            // 
            // DlgInsertDetail
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(816, 566);
            this.Controls.Add(this.PanelBottom);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.PanelTop);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "DlgInsertDetail";
            this.ShowInTaskbar = false;
            this.Text = "选择组成";
            this.PanelBottom.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_SelectedGrid)).EndInit();
            this.panel5.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.PanelTop.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

        #region 以行方式增加一个物料到已选表格grid

        /// <summary>
        /// Adds the current labour row to the selection. Quantity starts at 1 and the type is
        /// TwoFee.
        /// </summary>
        void GridManual_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = manualCtrl.GridManual.ColFixed;
            int selectRow = manualCtrl.GridManual.Row;

            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = this.SelectFlag.gljCode;
            // Keeps the picker's Row object so the row can be hidden now and shown again when the
            // pick is removed or OK is pressed.
            row["UserData"] = manualCtrl.GridManual.Rows[manualCtrl.GridManual.Row];
            row["GljType"] = GljType.Manual;
            row["代号"] = manualCtrl.GridManual[selectRow, PrjManualCols.GljCode + fixCol];
            row["名称"] = manualCtrl.GridManual[selectRow, PrjManualCols.Name + fixCol];
            row["单位"] = manualCtrl.GridManual[selectRow, PrjManualCols.Unit + fixCol];
            // Both prices are set to 0 first, so a failed copy leaves numbers rather than DBNull.
            // The failure is reported and the add continues.
            try
            {
                row["预算单价"] = row["基价"] = 0;
                row["预算单价"] = manualCtrl.GridManual[selectRow, PrjManualCols.Price + fixCol];
                row["基价"] = manualCtrl.GridManual[selectRow, PrjManualCols.LimitPrice + fixCol];
                // A 基价 whose text is exactly "0" is replaced by the budget price. For example, a
                // price of 35 with 基价 0 gives 35 in both columns.
                if (row["基价"] == null || "0".Equals(row["基价"].ToString()))
                    row["基价"] = row["预算单价"];
            }
            catch (Exception exc2)
            {
                ExceptionFinction.HandleOtherExption(exc2, this);
            }
            row["数量"] = 1;
            row["类型"] = FeeKindDefine.TwoFee;

            //判断是否先移除现有物料
            if (IsReplace)
            {
                // Iterates from the end so removing rows does not shift the indexes still to be
                // visited.
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            // Hiding the source row right after adding keeps the same item from being picked again
            // while it sits in the selection.
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;



            // Rebinding refreshes the selected grid with the changed table.
            m_SelectedGrid.BindData(selectedTable);

        }//End Function

        /// <summary>
        /// Adds the current material row. The code CQ119081 alone gets FetchFeeType.NotFeeMaterial
        /// as GljType, and every other material gets GljType.Meterial.
        /// </summary>
        void MaterialGrid_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = materialCtrl.MaterialGrid.ColFixed;
            int selectRow = materialCtrl.MaterialGrid.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = this.SelectFlag.gljCode;
            row["UserData"] = materialCtrl.MaterialGrid.Rows[materialCtrl.MaterialGrid.Row];

            row["代号"] = materialCtrl.MaterialGrid[selectRow, fixCol + PrjMaterialDetailCols.ColGLjCode];
            if (row["代号"].ToString().Trim().Equals("CQ119081"))
            {
                row["GljType"] = FetchFeeType.NotFeeMaterial;
            }
            else
            {
                row["GljType"] = GljType.Meterial;
            }
            row["名称"] = materialCtrl.MaterialGrid[selectRow, fixCol + PrjMaterialDetailCols.ColName];
            string gm_Unit = materialCtrl.MaterialGrid[selectRow, fixCol + PrjMaterialDetailCols.ColUnit].ToString() + "";
            object gm_Price = materialCtrl.MaterialGrid[selectRow, fixCol + PrjMaterialDetailCols.ColPrice];
            object gm_LimitPrice = materialCtrl.MaterialGrid[selectRow, fixCol + PrjMaterialDetailCols.ColLimitPrice];
            // In replace mode a machine context turns t into kg; otherwise the material's unit is
            // matched to unitCode in either direction. Outside replace mode t becomes kg unless
            // _isComp is set. Example: 3500 per t becomes 3.5 per kg, and 2.4 per kg with unitCode
            // t becomes 2400 per t.
            if (IsReplace)
            {
                if (_isMachine)
                {
                    // kg is already the target unit here, so the unit and prices stay as read.
                    if (gm_Unit.Trim().ToLower().Equals("kg"))
                    { }
                    else if (gm_Unit.Trim().ToLower().Equals("t"))
                    {
                        gm_Unit = "kg";
                        gm_Price = CommonCSharp.Function.Div(gm_Price, 1000);
                        gm_LimitPrice = CommonCSharp.Function.Div(gm_LimitPrice, 1000);
                    }
                }
                else if (unitCode.Trim().ToLower().Equals("t")
                    && gm_Unit.Trim().ToLower().Equals("kg"))
                {
                    gm_Unit = "t";
                    gm_Price = CommonCSharp.Function.Multi(gm_Price, 1000);
                    gm_LimitPrice = CommonCSharp.Function.Multi(gm_LimitPrice, 1000);
                }
                else if (unitCode.Trim().ToLower().Equals("kg")
                    && gm_Unit.Trim().ToLower().Equals("t"))
                {
                    gm_Unit = "kg";
                    gm_Price = CommonCSharp.Function.Div(gm_Price, 1000);
                    gm_LimitPrice = CommonCSharp.Function.Div(gm_LimitPrice, 1000);
                }
            }
            else
            {
                if (!_isComp)
                {
                    if (gm_Unit.ToLower().Trim().Equals("t"))
                    {
                        gm_Unit = "kg";
                        gm_Price = CommonCSharp.Function.Div(gm_Price, 1000);
                        gm_LimitPrice = CommonCSharp.Function.Div(gm_LimitPrice, 1000);
                    }
                }
            }

            // The possibly converted unit and prices, not the raw grid cells, go into the row.
            row["单位"] = gm_Unit;
            try
            {
                row["预算单价"] = row["基价"] = 0;
                row["预算单价"] = gm_Price;
                row["基价"] = gm_LimitPrice;
                if (row["基价"] == null || "0".Equals(row["基价"].ToString()))
                    row["基价"] = row["预算单价"];
            }
            catch (Exception exc1)
            {
                ExceptionFinction.HandleOtherExption(exc1, this);
            }
            row["数量"] = 1;
            // 类型 gets the GljType value Meterial, whereas labour and machines use FeeKindDefine
            // values.
            row["类型"] = ZalbeRex.Static.GljType.Meterial;

            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);

        }//End Function

        /// <summary>
        /// Adds the current machine row. A unit of 元 gives OneFee and any other unit gives Machine.
        /// 额定容量 copies the GGNumeric column.
        /// </summary>
        void MachineGrid_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = machineCtrl.MachineGrid.ColFixed;
            int selectRow = machineCtrl.MachineGrid.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = this.SelectFlag.gljCode;
            row["UserData"] = machineCtrl.MachineGrid.Rows[machineCtrl.MachineGrid.Row];
            row["GljType"] = GljType.Machine;

            row["代号"] = machineCtrl.MachineGrid[selectRow, fixCol + PrjMachineMainCols.GLJCode];
            row["名称"] = machineCtrl.MachineGrid[selectRow, fixCol + PrjMachineMainCols.Name];
            row["单位"] = machineCtrl.MachineGrid[selectRow, fixCol + PrjMachineMainCols.Unit];
            try
            {
                row["预算单价"] = row["基价"] = 0;
                row["预算单价"] = machineCtrl.MachineGrid[selectRow, PrjMachineMainCols.Price + fixCol];
                row["基价"] = machineCtrl.MachineGrid[selectRow, PrjMachineMainCols.LimitPrice + fixCol];
                if (row["基价"] == null || "0".Equals(row["基价"].ToString()))
                    row["基价"] = row["预算单价"];
            }
            catch (Exception exc3)
            {
                ExceptionFinction.HandleOtherExption(exc3, this);
            }

            row["数量"] = 1;
            if (row["单位"].ToString().Trim().Equals("元"))
                row["类型"] = FeeKindDefine.OneFee;
            else
                row["类型"] = FeeKindDefine.Machine;
            row["额定容量"] = machineCtrl.MachineGrid[selectRow, fixCol
                + PrjMachine.PrjMachineMainCols.ColGGNumeric];
            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);

        }//End Function

        /// <summary>
        /// Adds an append ration. Only code, name, unit, quantity, GljType and UserData are filled,
        /// leaving parentGljCode, both prices and 类型 as DBNull.
        /// </summary>
        void m_GridAppend_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = appendCtrl.m_GridAppend.ColFixed;
            int selectRow = appendCtrl.m_GridAppend.Row;
            System.Data.DataRow row = selectedTable.NewRow();

            row["UserData"] = appendCtrl.m_GridAppend.Rows[selectRow];
            row["GljType"] = GljType.Append;
            row["代号"] = appendCtrl.m_GridAppend[selectRow, fixCol + PrjAppendCols.AppendRationCode];
            row["名称"] = appendCtrl.m_GridAppend[selectRow, fixCol + PrjAppendCols.Name];

            row["数量"] = 1;


            row["单位"] = appendCtrl.m_GridAppend[selectRow, fixCol + PrjAppendCols.Unit];
            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);
        }

        /// <summary>
        /// Adds a sub-price. Like append rations, it fills no parentGljCode, prices or 类型.
        /// </summary>
        void m_GridSubprice_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = subPriceSelect.m_GridSubprice.ColFixed;
            int selectRow = subPriceSelect.m_GridSubprice.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            ((Row)subPriceSelect.m_GridSubprice.Rows[selectRow]).UserData = subPriceSelect.CheckBoxLink.Checked;
            // The grid row's UserData was just set to the link checkbox state. ButtonOk_Click
            // later moves that bool into this row's UserData column.
            row["UserData"] = subPriceSelect.m_GridSubprice.Rows[selectRow];
            row["GljType"] = GljType.SubPrice;

            row["代号"] = subPriceSelect.m_GridSubprice[selectRow, fixCol + PrjSubpriceCols.RationCode];
            row["名称"] = subPriceSelect.m_GridSubprice[selectRow, fixCol + PrjSubpriceCols.Name];
            row["数量"] = 1;


            row["单位"] = subPriceSelect.m_GridSubprice[selectRow, fixCol + PrjSubpriceCols.Unit];
            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);
        }

        /// <summary>
        /// Adds a semi price. Both price columns take the same Price cell, and any failure while
        /// copying is ignored, leaving those columns as they were.
        /// </summary>
        void m_GridSemiPrice_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = semiPriceSelect.m_GridSemiPrice.ColFixed;
            int selectRow = semiPriceSelect.m_GridSemiPrice.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = this.SelectFlag.gljCode;
            row["UserData"] = semiPriceSelect.m_GridSemiPrice.Rows[semiPriceSelect.m_GridSemiPrice.Row];
            row["GljType"] = GljType.Semi;

            row["代号"] = semiPriceSelect.m_GridSemiPrice[selectRow, fixCol + PrjSemiPriceCols.PriceCode];
            row["名称"] = semiPriceSelect.m_GridSemiPrice[selectRow, fixCol + PrjSemiPriceCols.Name];
            row["数量"] = 1;
            try
            {
                row["预算单价"] = semiPriceSelect.m_GridSemiPrice[selectRow, fixCol + PrjSemiPriceCols.Price];
                row["基价"] = semiPriceSelect.m_GridSemiPrice[selectRow, fixCol + PrjSemiPriceCols.Price];
                if (row["基价"] == null || "0".Equals(row["基价"].ToString()))
                    row["基价"] = row["预算单价"];
            }
            catch (Exception)
            {
            }
            row["单位"] = semiPriceSelect.m_GridSemiPrice[selectRow, fixCol + PrjSemiPriceCols.Unit];

            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);
        }

        /// <summary>
        /// Works like the semi-price handler but reads the insert-price grid; the pick is also
        /// typed GljType.Semi.
        /// </summary>
        void SemiInsertGrid_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = semiinsertPriceSelect.SemiInsertGrid.ColFixed;
            int selectRow = semiinsertPriceSelect.SemiInsertGrid.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = this.SelectFlag.gljCode;
            row["UserData"] = semiinsertPriceSelect.SemiInsertGrid.Rows[semiinsertPriceSelect.SemiInsertGrid.Row];
            row["GljType"] = GljType.Semi;

            row["代号"] = semiinsertPriceSelect.SemiInsertGrid[selectRow, fixCol + PrjSemiInsertPriceCols.PriceCode];
            row["名称"] = semiinsertPriceSelect.SemiInsertGrid[selectRow, fixCol + PrjSemiInsertPriceCols.Name];
            row["数量"] = 1;
            try
            {
                row["预算单价"] = semiinsertPriceSelect.SemiInsertGrid[selectRow, fixCol + PrjSemiInsertPriceCols.Price];
                row["基价"] = semiinsertPriceSelect.SemiInsertGrid[selectRow, fixCol + PrjSemiInsertPriceCols.Price];
                if (row["基价"] == null || "0".Equals(row["基价"].ToString()))
                    row["基价"] = row["预算单价"];
            }
            catch (Exception)
            {
            }
            row["单位"] = semiinsertPriceSelect.SemiInsertGrid[selectRow, fixCol + PrjSemiInsertPriceCols.Unit];

            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);
        }


        /// <summary>
        /// Adds a mix-proportion row, typed as material (GljType.Meterial), with 基价 falling back to
        /// the budget price when it reads "0".
        /// </summary>
        void m_GridAssort_DoubleClick(object sender, EventArgs e)
        {
            int fixCol = assortSelect.m_GridAssort.ColFixed;
            int selectRow = assortSelect.m_GridAssort.Row;
            System.Data.DataRow row = selectedTable.NewRow();
            row["parentGljCode"] = this.SelectFlag.gljCode;
            row["UserData"] = assortSelect.m_GridAssort.Rows[assortSelect.m_GridAssort.Row];
            row["GljType"] = GljType.Meterial;

            row["代号"] = assortSelect.m_GridAssort[selectRow, fixCol + PrjAssortCols.GljCode];
            row["名称"] = assortSelect.m_GridAssort[selectRow, fixCol + PrjAssortCols.Name];
            row["数量"] = 1;
            try
            {
                row["预算单价"] = assortSelect.m_GridAssort[selectRow, fixCol + PrjAssortCols.Price];
                row["基价"] = assortSelect.m_GridAssort[selectRow, fixCol + PrjAssortCols.LimitPrice];
                if (row["基价"] == null || "0".Equals(row["基价"].ToString()))
                    row["基价"] = row["预算单价"];
            }
            catch (Exception)
            {
            }
            row["单位"] = assortSelect.m_GridAssort[selectRow, fixCol + PrjAssortCols.Unit];
            //判断是否先移除现有物料
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            selectedTable.Rows.Add(row);

            ((Row)row["UserData"]).Visible = false;


            m_SelectedGrid.BindData(selectedTable);
        }



        /// <summary>
        /// Expands the double-clicked foundation ration into one selected row per row returned by
        /// OnRationDoubleClicked, passing ckbNotGGXH's state along. Quantities come from
        /// rationQuantity, keyed by those returned rows. Ration picks carry no UserData, so nothing
        /// in the picker is hidden.
        /// </summary>
        void m_GridDetail_DoubleClick(object sender, EventArgs e)
        {

            bool isMainRation = false;//是否选择主定额
            double number = 1;//定额主项数量

            // This must run before the rows below are removed or added, because it reads the
            // first row already in selectedTable.
            isMainRation = isSelectMainRation(ref number);


            PrjRation PrjDataAccess = (PrjRation)rationSelect.m_GridDetail.PrjDataAccess;

            Hashtable rationQuantity = new Hashtable();

            DataTable dt = PrjDataAccess.OnRationDoubleClicked(rationSelect.m_GridDetail, ref rationQuantity, ckbNotGGXH.Checked);
            // A null table returns before anything changes, including the replace-mode clearing.
            if (dt == null)
                return;
            if (IsReplace)
            {
                for (int i = this.selectedTable.Rows.Count - 1; i >= 0; i--)
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
            }
            foreach (DataRow row in dt.Rows)
            {
                DataRow _row = selectedTable.NewRow();
                // parentGljCode takes the ration's sort column text instead of SelectFlag.gljCode.
                _row["parentGljCode"] = row[PrjRationCols.RationSort].ToString();
                _row["GljType"] = GljType.BaseRation;
                _row["代号"] = row[PrjRationCols.RationCode];
                _row["名称"] = row[PrjRationCols.Name];
                _row["单位"] = row[PrjRationCols.Unit];

                // Example: a factor of 0.5 from isSelectMainRation and a ration quantity of 2 give
                // a 数量 of 1.
                if (isMainRation) _row["数量"] = CommonCSharp.Function.Multi(number, rationQuantity[row]);
                else _row["数量"] = rationQuantity[row];

                _row["treeid"] = row[PrjRationCols.TreeID];

                selectedTable.Rows.Add(_row);
            }


            m_SelectedGrid.BindData(selectedTable);
        }

        /// <summary>
        /// 判断定额中是否存在Q定额，存在，给出调整系数
        /// </summary>
        private bool isSelectMainRation(ref double Qnumber)
        {
            // Looks up the first selected row's code as a foundation ration. If the ration has a
            // detail whose code starts with Q, Qnumber becomes that detail's Amount divided by
            // FUN_GetUnitPreNum of the ration's unit, and the method returns true. With an empty
            // selection or no match, Qnumber keeps its incoming value and false is returned.
            bool result = false;
            if (selectedTable.Rows.Count >= 1)
            {
                string rationCode = selectedTable.Rows[0]["代号"].ToString();
                string sql = "select top 1 a.Amount/DBO.FUN_GetUnitPreNum(b.unit) "
                    + " from sdfoundation..FoundationRationDetail a, sdfoundation..FoundationRation b"
                    + " where b.rationcode='{0}' and a.rationcode=b.rationcode "
                    + " and a.detailcode like 'Q%' ";

                // Single quotes are doubled so a code containing one stays inside the SQL string
                // literal.
                sql = string.Format(sql, rationCode.Replace("'", "''"));

                System.Data.DataTable dt = _TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
                // The query asks for top 1, so at most the first matching detail sets the factor.
                if (dt.Rows.Count > 0)
                {
                    Qnumber = CommonCSharp.Function.ToDouble(dt.Rows[0][0], 1d, false);
                    result = true;
                }
            }
            return result;
        }

        #endregion

        private void ButtonSel_Click(object sender, System.EventArgs e)
        {
        }


        /// <summary>
        /// Shows the picker row again before dropping the pick; ration rows have DBNull UserData
        /// and skip that step. A failure while showing the row is reported, but the row is still
        /// removed from the table.
        /// </summary>
        private void RemoveSelectedRows(DataRow _row)
        {
            try
            {
                if (DBNull.Value != _row["UserData"])
                    ((Row)_row["UserData"]).Visible = true;
            }
            catch (Exception exc7)
            {
                ExceptionFinction.HandleOtherExption(exc7, null);
            }
            selectedTable.Rows.Remove(_row);
        }

        /// <summary>
        /// Double-clicking a cell in an editable column leaves it for editing, and any other cell
        /// removes that row. The table index is the grid row minus the fixed rows; for example,
        /// grid row 3 with one fixed row is table row 2.
        /// </summary>
        private void m_SelectedGrid_DoubleClick(object sender, System.EventArgs e)
        {
            try
            {
                if (IsReplace) return;//替换时，不允许移除

                if (m_SelectedGrid.Cols[m_SelectedGrid.Col].AllowEditing)
                {
                    return;
                }

                System.Data.DataRow row = selectedTable.Rows[m_SelectedGrid.Row - m_SelectedGrid.Rows.Fixed];

                RemoveSelectedRows(row);

            }//End Try
            catch (Exception exc8)
            {
                ExceptionFinction.HandleOtherExption(exc8, null);
            }

        }

        /// <summary>
        /// With no valid selection, Row becomes Rows.Count minus Rows.Fixed. With one fixed row and
        /// four grid rows that is row 3, the last data row, which is table index 2. With an empty
        /// table the lookup index is -1, and the resulting exception is reported.
        /// </summary>
        private void ButtonRemove_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (IsReplace) return;//替换时，不允许移除

                if (!m_SelectedGrid.IsSelectionValid())
                    m_SelectedGrid.Row = m_SelectedGrid.Rows.Count - m_SelectedGrid.Rows.Fixed;
                System.Data.DataRow row = selectedTable.Rows[m_SelectedGrid.Row - m_SelectedGrid.Rows.Fixed];

                RemoveSelectedRows(row);

            }//End Try
            catch (Exception exc9)
            {
                ExceptionFinction.HandleOtherExption(exc9, null);
            }
        }

        /// <summary>
        /// Parses the cell's current text as an integer and cancels the edit when it is 0. For
        /// example, a 数量 of 1 can be edited and 0 cannot. Text such as 1.5 fails to parse, the
        /// failure is reported, and the edit goes ahead.
        /// </summary>
        private void m_SelectedGrid_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            try
            {
                int canModify = int.Parse(m_SelectedGrid[e.Row, e.Col].ToString());
                if (canModify == 0)
                    e.Cancel = true;
            }//End Try
            catch (Exception exc10)
            {
                ExceptionFinction.HandleOtherExption(exc10, null);
            }
        }

        /// <summary>
        /// Before closing, each pick's source row is made visible again. Its UserData column is
        /// swapped from the Row object to that Row's own UserData, or DBNull when that is null; for
        /// sub-prices this is the link checkbox state. The grid row's UserData is then cleared, so
        /// callers find no Row objects in TheSelectedTable.
        /// </summary>
        private void ButtonOk_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.OK;

            foreach (System.Data.DataRow row in selectedTable.Rows)
            {
                if (DBNull.Value != row["UserData"])
                {
                    Row gridRow = (Row)row["UserData"];
                    gridRow.Visible = true;
                    row["UserData"] = gridRow.UserData == null ? DBNull.Value : gridRow.UserData;
                    gridRow.UserData = null;
                }
            }
            this.Close();
            Application.DoEvents();
        }//End Function


        /// <summary>
        /// Hides rather than overrides Form.ShowDialog, so this preparation runs only when the
        /// method is called through a DlgInsertDetail reference. It refreshes the pickers whose
        /// tabs are present, points the shared ration picker at this dialog's text box and applies
        /// the current filter. It then selects the gljtype tab and the searched row, clears picks
        /// left from an earlier showing, and shows the form modally.
        /// </summary>
        public void ShowDialog()
        {

            if (MagicTab.TabPages.Contains(PageManual))
                manualCtrl.UpdateData(true);

            if (MagicTab.TabPages.Contains(PageMaterial))
                materialCtrl.UpdateData(true);

            if (MagicTab.TabPages.Contains(PageMachine))
                machineCtrl.UpdateData(true);

            if (MagicTab.TabPages.Contains(PageSemi))
                semiPriceSelect.UpdateData(true);

            if (MagicTab.TabPages.Contains(pageSubPrice))
                subPriceSelect.UpdateData(true);

            // The shared ration picker may still point to another dialog's text box, so it is
            // pointed at this one on every showing.
            rationSelect.TxtContent = this.TxtContext;
            FilterChanged(null, null);
            if (_gljtype != -1)
            {
                // The index counts only the tabs PageVisible kept. So 1 means material only when
                // labour comes first, and 2 means machine only when labour and material both come
                // first.
                MagicTab.SelectedIndex = _gljtype;
                if (_gljcode_Like != "")
                {
                    if (_gljtype == 1)
                    {
                        BaseGrid grid = this.materialCtrl.MaterialGrid;
                        grid.Row = grid.FindRow(_gljcode_Like, grid.Rows.Fixed, grid.ColFixed + PrjMaterialDetailCols.ColGLjCode, false);
                    }
                    if (_gljtype == 2)
                    {
                        BaseGrid grid = this.machineCtrl.MachineGrid;
                        grid.Row = grid.FindRow(_gljcode_Like, grid.Rows.Fixed, grid.ColFixed + PrjMachineMainCols.GLJCode, false);
                    }
                }
            }


            // Clears picks from an earlier showing from the end backwards, which also shows their
            // picker rows again. A failure on one row is ignored and the loop continues.
            for (int i = selectedTable.Rows.Count - 1; i >= 0; i--)
            {
                try
                {
                    RemoveSelectedRows(selectedTable.Rows[i]);
                }
                catch (Exception)
                {
                }

            }

            // base.ShowDialog blocks until OK or Cancel closes the form.
            base.ShowDialog();
        }


        /// <summary>
        /// Applies the keyword, the price-greater-than-zero option and the fuzzy option to the
        /// picker on the selected tab that derives from PageBaseWithFilter. Tabs without such a
        /// picker are left alone.
        /// </summary>
        private void FilterChanged(object sender, System.EventArgs e)
        {
            PageBaseWithFilter page = GetCurrentPage();
            if (page == null)
                return;

            page.FilterGrid(txtResult.Text.Trim(),
                CheckBoxBig0.Checked,
                CheckBoxSoSo.Checked);
        }

        /// <summary>
        /// Returns the first PageBaseWithFilter among the selected tab's controls, or null when
        /// there is none.
        /// </summary>
        public PageBaseWithFilter GetCurrentPage()
        {
            Crownwood.Magic.Controls.TabPage page = MagicTab.SelectedTab;
            foreach (System.Windows.Forms.UserControl ctrl in page.Controls)
            {
                if (ctrl is PageBaseWithFilter)
                    return (PageBaseWithFilter)ctrl;
            }

            return null;

        }//End Function

        /// <summary>
        /// Cancel closes the form through the DialogResult set on the button in the designer; this
        /// handler only processes pending messages.
        /// </summary>
        private void ButtonCancel_Click(object sender, System.EventArgs e)
        {
            Application.DoEvents();

        }

        /// <summary>
        /// ckbNotGGXH, whose state is passed to OnRationDoubleClicked, is visible only while the
        /// foundation ration tab is selected.
        /// </summary>
        private void MagicTab_SelectionChanged(object sender, EventArgs e)
        {
            if (MagicTab.SelectedTab == pageFoundationRation)
            {
                ckbNotGGXH.Visible = true;
            }
            else
            {
                ckbNotGGXH.Visible = false;
            }
        }

    }//End Class
}//End namespace
