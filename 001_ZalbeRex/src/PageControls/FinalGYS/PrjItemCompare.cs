/*
 * A page for comparing project schemes, with a tree grid m_Grid bound to the project's compare
 * table. Loading runs resource SQL that fills and links compare data. Calculation handles each
 * selected scheme in turn: it copies the scheme's values into the shared ProjTable, runs the
 * project-wide calculation, copies the results back into ProjTableCompare and then runs a summary
 * query. Export fills two hidden grids, one with compare rows and one with a summary query result,
 * and saves both to a chosen Excel file. Every database step is followed by UpdateData and
 * colsShow on the grid.
 */
using System;
using System.Data;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary;
using C1.Win.C1FlexGrid;

using ZalbeRex.Function;
namespace ZalbeRex.PageControls.FinalGYS
{
	/// <summary>
	/// PrjItemCompare 的摘要说明。
	/// </summary>
	public class PrjItemCompare : PageControlBase
	{
        private System.Windows.Forms.Panel pnltitle;
        private System.Windows.Forms.Panel pnlMain;
        /// <summary>
        /// The visible tree grid. Export also reads its column widths by index to decide which
        /// export columns to keep.
        /// </summary>
        internal BaseTree m_Grid;
        private System.Windows.Forms.Label lblItemConmpare;
        private System.Windows.Forms.Button btnLoad;
        private System.Windows.Forms.Button btnSetPar;

        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.Button btnCompute;
        private System.Windows.Forms.Button btnOutput;
        private System.Windows.Forms.Button btnOnly;

        /// <summary>
        /// These two grids are hidden and serve only as export sources. m_Grid_forOutput gets the
        /// compare table's data, and m_Grid_forOutputAll gets the summary query built in
        /// loadFinalAlldata.
        /// </summary>
        internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid_forOutput;
        internal C1.Win.C1FlexGrid.C1FlexGrid m_Grid_forOutputAll;
      
		public PrjItemCompare()
		{
			InitializeComponent();
            specialIn();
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
			base.Dispose( disposing );
		}

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.pnltitle = new System.Windows.Forms.Panel();
            this.btnLoad = new System.Windows.Forms.Button();
            this.lblItemConmpare = new System.Windows.Forms.Label();
            this.btnSetPar = new System.Windows.Forms.Button();
            this.btnCompute = new System.Windows.Forms.Button();
            this.btnOutput = new System.Windows.Forms.Button();
            this.btnOnly = new System.Windows.Forms.Button();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.m_Grid_forOutputAll = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.m_Grid_forOutput = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.m_Grid = new BaseTree();
            this.pnltitle.SuspendLayout();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_forOutputAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_forOutput)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
            this.SuspendLayout();
            // 
            // pnltitle
            // 
            this.pnltitle.Controls.Add(this.btnLoad);
            this.pnltitle.Controls.Add(this.lblItemConmpare);
            this.pnltitle.Controls.Add(this.btnSetPar);
            this.pnltitle.Controls.Add(this.btnCompute);
            this.pnltitle.Controls.Add(this.btnOutput);
            this.pnltitle.Controls.Add(this.btnOnly);
            this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnltitle.Location = new System.Drawing.Point(0, 0);
            this.pnltitle.Name = "pnltitle";
            this.pnltitle.Size = new System.Drawing.Size(952, 56);
            this.pnltitle.TabIndex = 8;
            // 
            // btnLoad
            // 
            this.btnLoad.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnLoad.Location = new System.Drawing.Point(120, 20);
            this.btnLoad.Name = "btnLoad";
            this.btnLoad.TabIndex = 2;
            this.btnLoad.Text = "加载数据";
            this.btnLoad.Click += new System.EventHandler(this.btnLoad_Click);
            // 
            // lblItemConmpare
            // 
            this.lblItemConmpare.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblItemConmpare.Location = new System.Drawing.Point(10, 24);
            this.lblItemConmpare.Name = "lblItemConmpare";
            this.lblItemConmpare.Size = new System.Drawing.Size(88, 16);
            this.lblItemConmpare.TabIndex = 1;
            this.lblItemConmpare.Text = "方案比选设计:";
            this.lblItemConmpare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnSetPar
            // 
            this.btnSetPar.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetPar.Location = new System.Drawing.Point(208, 20);
            this.btnSetPar.Name = "btnSetPar";
            this.btnSetPar.Size = new System.Drawing.Size(96, 23);
            this.btnSetPar.TabIndex = 2;
            this.btnSetPar.Text = "方案参数设置";
            this.btnSetPar.Click += new System.EventHandler(this.btnSetPar_Click);
            // 
            // btnCompute
            // 
            this.btnCompute.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCompute.Location = new System.Drawing.Point(384, 20);
            this.btnCompute.Name = "btnCompute";
            this.btnCompute.TabIndex = 2;
            this.btnCompute.Text = "比选计算";
            this.btnCompute.Click += new System.EventHandler(this.btnCompute_Click);
            // 
            // btnOutput
            // 
            this.btnOutput.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOutput.Location = new System.Drawing.Point(648, 19);
            this.btnOutput.Name = "btnOutput";
            this.btnOutput.TabIndex = 2;
            this.btnOutput.Text = "数据导出";
            this.btnOutput.Click += new System.EventHandler(this.btnOutput_Click);
            // 
            // btnOnly
            // 
            this.btnOnly.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOnly.Location = new System.Drawing.Point(488, 20);
            this.btnOnly.Name = "btnOnly";
            this.btnOnly.Size = new System.Drawing.Size(112, 23);
            this.btnOnly.TabIndex = 2;
            this.btnOnly.Text = "计算推选项目";
            this.btnOnly.Click += new System.EventHandler(this.btnOnly_Click);
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.m_Grid_forOutputAll);
            this.pnlMain.Controls.Add(this.m_Grid_forOutput);
            this.pnlMain.Controls.Add(this.m_Grid);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 56);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(952, 456);
            this.pnlMain.TabIndex = 9;
            // 
            // m_Grid_forOutputAll
            // 
            this.m_Grid_forOutputAll.ColumnInfo = "10,1,0,0,0,75,Columns:";
            this.m_Grid_forOutputAll.Location = new System.Drawing.Point(208, 48);
            this.m_Grid_forOutputAll.Name = "m_Grid_forOutputAll";
            this.m_Grid_forOutputAll.Rows.DefaultSize = 18;
            this.m_Grid_forOutputAll.Size = new System.Drawing.Size(552, 224);
            this.m_Grid_forOutputAll.StyleInfo = "Normal{Font:宋体, 9pt;}\tAlternate{}\tFixed{BackColor:Window;ForeColor:ControlText;" +
                "Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:Highli" +
                "ghtText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}" +
                "\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1" +
                ",ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0" +
                "{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubto" +
                "tal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_forOutputAll.TabIndex = 6;
            this.m_Grid_forOutputAll.Visible = false;
            // 
            // m_Grid_forOutput
            // 
            this.m_Grid_forOutput.ColumnInfo = "10,1,0,0,0,75,Columns:";
            this.m_Grid_forOutput.Location = new System.Drawing.Point(344, 152);
            this.m_Grid_forOutput.Name = "m_Grid_forOutput";
            this.m_Grid_forOutput.Rows.DefaultSize = 18;
            this.m_Grid_forOutput.Size = new System.Drawing.Size(552, 224);
            this.m_Grid_forOutput.StyleInfo = "Normal{Font:宋体, 9pt;}\tAlternate{}\tFixed{BackColor:Window;ForeColor:ControlText;" +
                "Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:Highli" +
                "ghtText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}" +
                "\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1" +
                ",ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0" +
                "{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubto" +
                "tal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_forOutput.TabIndex = 6;
            this.m_Grid_forOutput.Visible = false;
            // 
            // m_Grid
            // 
            this.m_Grid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Grid.AutoResize = false;
            this.m_Grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
            this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlig" +
                "nFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBo" +
                "ttom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextA" +
                "lignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid.ExtendLastCol = true;
            this.m_Grid.GridCaption = "";
            this.m_Grid.GridName = "";
            this.m_Grid.isFresh = false;
            this.m_Grid.Location = new System.Drawing.Point(0, 0);
            this.m_Grid.Name = "m_Grid";
            this.m_Grid.ParentGrid = null;
            this.m_Grid.PrimaryKeyName = "";
            this.m_Grid.Rows.DefaultSize = 18;
            this.m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_Grid.ShowCursor = true;
            this.m_Grid.Size = new System.Drawing.Size(952, 456);
            this.m_Grid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor" +
                ":Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark," +
                "Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{" +
                "}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}" +
                "\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
                "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark" +
                ";ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubto" +
                "tal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDark" +
                "Dark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSu" +
                "btotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid.TabIndex = 4;
            this.m_Grid.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Grid.UIElement = null;
            this.m_Grid.UserData = null;
            this.m_Grid.UserData2 = null;
            this.m_Grid.UserData3 = null;
            this.m_Grid.UserData4 = null;
            // 
            // PrjItemCompare
            // 
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnltitle);
            this.Name = "PrjItemCompare";
            this.Size = new System.Drawing.Size(952, 512);
            this.pnltitle.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_forOutputAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_forOutput)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
            this.ResumeLayout(false);

		}
        //初识加载
        protected override void LoadInitial()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            base.LoadInitial();
            // Binds the grid to the project's tree setting and compare table. Edits are not saved
            // automatically; each AfterEdit is passed on to the compare table's own AfterEdit
            // handler.
            m_Grid.InitialBaseGrid(m_ItemForm.m_PrjTreeSetting, m_ItemForm.m_PrjModule.m_PrjTableCompare);            
            this.m_PageName = ZalbeRex.Enum.EnumPageName.ItemCompare;
            m_Grid.AutoSaveAfterEdit = false;
            m_Grid.AfterEdit += new RowColEventHandler(m_Grid_AfterEdit);

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
          
        }
 /// <summary>
        /// 从数据库更新到界面
        /// </summary>
        protected override void DataFromSource2UI()
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            // Only the insertData query runs before reading here. btnLoad_Click also runs the
            // linkData query afterwards.
            m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, (Resource.Items["201505_ItemCompare_insertData"]));
          
            // This refresh and colsShow pair follows every database change in this class, so the
            // grid shows the latest rows with the compare table's column settings.
            this.m_Grid.UpdateData(true, null, null);
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
          
        }
        /// <summary>
        /// 从Form显示到数据库
        /// </summary>
        protected override void DataFromUI2Source()
        {
           
            try
            {

    
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            finally
            {

            }
            
        }
        private void specialIn()
        {
           

        }

        protected override void FuncCalcluteAll()
        {
            try
            {
      
            }
            catch (Exception)
            { }
        }

        protected override void EnableAllowEdit()
        {

            base.EnableAllowEdit();
            // The title panel holds all five action buttons, so toggling it turns load, parameter,
            // compute, recommended-item and export actions on or off together with editing.
            this.pnltitle.Enabled = true;
        }
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            this.pnltitle.Enabled = false;

        }
        protected override void FuncRefreshDataForSelected()
        {
            int nrow = m_Grid.Row;        
           
            m_Grid.Row = nrow;
        }
  

      
        private void btnSetPar_Click(object sender, System.EventArgs e)
        {
             Dialog.dlgItemPar dlg = new ZalbeRex.Dialog.dlgItemPar(m_ItemForm.m_PrjModule);
            // ShowDialog is modal, so the grid refresh below runs only after the parameter dialog
            // has closed.
            dlg.ShowDialog();
             m_Grid.UpdateData(true, null, null);
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid);
        }

        private void btnLoad_Click(object sender, System.EventArgs e)
        {
            // insertData runs before linkData. btnCompute_Click and btnOnly_Click call this
            // handler first, so each calculation starts from freshly loaded compare rows.
            m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, (Resource.Items["201505_ItemCompare_insertData"]));
            m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, (Resource.Items["201505_ItemCompare_linkData"]));
       
            this.m_Grid.UpdateData(true, null, null);
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid);
        }

        private void btnCompute_Click(object sender, System.EventArgs e)
        {
            btnLoad_Click(null, null);
            // One batch with two result sets. The first holds the selected schemes (issel=1),
            // sorted by isEndItem and then orderid, so the highest isEndItem value comes last. The
            // second holds the unselected schemes sorted by OrderID.
            string sql = "select compareID,CompareName from dbo.ProjTableComparePar where   issel=1  order by isEndItem,orderid "
                + " select compareID,CompareName from dbo.ProjTableComparePar  where issel=0  order by OrderID ";
            // dt takes the first result set and dt1 the second; the batch is executed once for
            // each.
            DataTable dt = m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            DataTable dt1 = m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[1];
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // Empties ProjTableAnalyseAll completely before any scheme runs, whereas btnOnly_Click
            // deletes only the rows of its one scheme.
            string sql1 = "delete from ProjTableAnalyseAll";
            m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, sql1);
          
            // ProjTable is shared by all schemes and is overwritten on each pass. The order of
            // copy in, calculate, copy out and summarise must stay as it is, and after the loop
            // ProjTable holds the values of the last scheme in dt.
            for (int i = 0; i <= dt.Rows.Count - 1; i++)
            {
                object compareid = dt.Rows[i][0];

                // Copies scheme values from ProjTableCompare into ProjTable by treeid, each block
                // gated by a ProjTableComparaColsShow row with IsShow=1. Id 1 copies CalBase and
                // Amount, id 2 the price fields, id 4 the fixture price only where SBdriveID is
                // not -1, and id 8 CalBase, amount and AssortAmountCode only where the code is
                // non-empty. With only id 2 shown, just the prices change.
                string sqlItem = @"declare @CompareID int select @CompareID ={0}
 
if exists (select * from dbo.ProjTableComparaColsShow where IsShow =1 and id=1)
begin
update A set A.CalBase=B.CalBase,A.Amount=B.Amount from  dbo.ProjTableCompare B ,dbo.ProjTable A
where A.treeid=B.treeid and CompareID ={0}
end
 
if exists (select * from dbo.ProjTableComparaColsShow where IsShow=1 and id=2) 
begin 
update A set A.price=B.price,A.priceid=B.priceid,A.pricecode=B.pricecode from  dbo.ProjTableCompare B ,dbo.ProjTable A                                        
where A.treeid=B.treeid and CompareID ={0}
end
 
if exists (select * from dbo.ProjTableComparaColsShow where IsShow=1 and id=4) 
begin   
  update A set A.FixturePrice=B.FixturePrice,A.SBdriveID=B.SBdriveID from  dbo.ProjTableCompare B ,dbo.ProjTable A 
where A.treeid=B.treeid and B.SBdriveID<>-1 and CompareID ={0}
end
if exists (select * from dbo.ProjTableComparaColsShow where IsShow=1 and id=8) 
begin 
update A 
set A.CalBase=B.CalBase,A.amount=B.amount, A.AssortAmountCode=B.AssortAmountCode from  dbo.ProjTableCompare B ,dbo.ProjTable A 
where A.treeid=B.treeid and B.AssortAmountCode<>''  and CompareID ={0}
end ";

                // The SQL contains no braces other than {0}, so string.Format fills every
                // placeholder with the compare id and cannot throw on format syntax.
                sqlItem = string.Format(sqlItem, compareid);
                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sqlItem);


                // A progress window titled with the scheme name is shown modelessly with five main
                // steps. The StepFunc delegate lets the calculation advance its bar, and the
                // window closes once the calculation returns.
                ZalbeRex.Dialog.CalculateProcess dlg = new ZalbeRex.Dialog.CalculateProcess(dt.Rows[i][1].ToString());
                dlg.Show();
                dlg.MainBarMax = 5;
                Dialog.StepFunc StepFunc = new ZalbeRex.Dialog.StepFunc(dlg.MainBarStepGo);
                // A database name starting with "GS" selects the SL calculation, and any other
                // name uses the standard one. The same test later chooses the summary query.
                if (m_ItemForm.m_PrjModule.Connection.Database.StartsWith("GS"))  m_ItemForm.FuncCalcluteAllCompareSL(StepFunc);
                else  m_ItemForm.FuncCalcluteAllCompare(StepFunc);
                dlg.Close();

                // Copies the inputs and the computed Total and FixtureTotal back from ProjTable
                // into this scheme's ProjTableCompare rows, so the results are kept before the
                // next scheme overwrites ProjTable.
                string sql5 = @"update A 
                        set   A.CalBase=B.CalBase,
                                                A.Amount=B.Amount ,
                                                A.price=B.price,
                                                A.priceid=B.priceid,
                                                A.pricecode=B.pricecode,
                                                A.SBdriveID=B.SBdriveID,
                                                A.AssortAmountCode=B.AssortAmountCode,
                                                A.Total=B.Total,
                                                A.FixtureTotal=B.FixtureTotal   
                          from  dbo.ProjTableCompare A ,dbo.ProjTable B where A.treeid=B.treeid and A.CompareID={0}";

                sql5 = string.Format(sql5, compareid);
                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text,sql5);

                // Chooses the summary query. GS databases use the 85000 variant when RationSortID
                // is 85000 and the general one otherwise. Other databases use SD2007 when
                // RationSortID is 100 and SD otherwise, so a non-GS database with RationSortID
                // 85000 gets the SD query.
                string synthesissql = "";
                if (m_ItemForm.m_PrjModule.Connection.Database.StartsWith("GS"))
                {
                    if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 85000)
                    {
                        synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAll85000"];
                    }
                    else synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAll"];
                }
                else if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 100) synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAllSD2007"];
                else synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAllSD"];
                // {0} is replaced as plain text, and CRLF and double tabs become three spaces, so
                // the resource text runs as a single line.
                synthesissql = synthesissql.Replace("{0}", compareid.ToString())
.Replace("\r\n", "   ").Replace("\t\t", "   ");
                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, synthesissql);


            }
            // Unselected schemes get only the summary query, with no copy into ProjTable and no
            // recalculation, so it runs on whatever their ProjTableCompare rows already hold.
            for (int i = 0; i <= dt1.Rows.Count - 1; i++)
            {

                object compareid = dt1.Rows[i][0];
                
                string synthesissql = "";
                if (m_ItemForm.m_PrjModule.Connection.Database.StartsWith("GS"))
                {
                    if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 85000)
                    {
                        synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAll85000"];
                    }
                    else synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAll"];
                }
                else if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 100) synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAllSD2007"];
                else synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAllSD"];
                synthesissql = synthesissql.Replace("{0}", compareid.ToString())
.Replace("\r\n", "   ").Replace("\t\t", "   ");
                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, synthesissql);


            }

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;




            // The grid is refreshed once, after every selected and unselected scheme has been
            // processed.
            this.m_Grid.UpdateData(true, null, null);
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid);

            // Resets islink to 0 on every ProjTableComparaColsShow row once calculation ends.
            string sqlComparaColsShow = " update dbo.ProjTableComparaColsShow set islink = 0";
            m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sqlComparaColsShow);


        }
        private void loadFinalAlldata()
        {
            // Only unselected schemes are listed, because their columns are dropped from the
            // summary table. Columns of all other schemes remain in the export.
            string sql = "select compareID,CompareName  from dbo.ProjTableComparePar where IsSel=0 order by OrderID ";
            DataTable dt = m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            string isql = "";
            // GS databases use the general summary select, and all others use the SD one.
            if (m_ItemForm.m_PrjModule.Connection.Database.StartsWith("GS")) isql = Resource.Items["201505_ItemCompare_SelectData_FinalAll"];
            else  isql =Resource.Items["201505_ItemCompare_SelectData_FinalAllSD"];
            isql = isql.Replace("\r\n", "   ").Replace("\t\t", "   ");
            DataTable dtshow = m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, isql).Tables[0];
            for (int i = 0; i <= dt.Rows.Count - 1; i++)
            {

                object compareid = dt.Rows[i][0];
                // Column suffixes are the compare id padded to two digits. Id 3 gives "03", so a
                // column named Total03 is removed; id 12 stays "12".
                string strid = compareid.ToString().PadLeft(2, '0');
                // The loop walks backwards so that RemoveAt does not shift columns it has not
                // checked yet. Columns 0 and 1 are never removed.
                for (int j = dtshow.Columns.Count - 1; j >= 2; j--)
                {
                    if (dtshow.Columns[j].ColumnName.EndsWith(strid)) dtshow.Columns.RemoveAt(j);
                }

            }
            m_Grid_forOutputAll.DataSource = dtshow;
        }
        private void btnOutput_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // Fills the hidden grid from the compare table's DataTable and applies the same
            // colsShow as the visible grid.
            m_Grid_forOutput.DataSource = m_ItemForm.m_PrjModule.m_PrjTableCompare.TheDataTable;
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid_forOutput);
            // Walks from the last column down to the first non-fixed one, so each removal only
            // affects higher indexes and column i still matches column i of m_Grid. The width test
            // reads m_Grid, so both grids must start with the same column order. Hidden columns
            // and the pricecode, sbdriveid and assortamountcode columns are dropped.
            for (int i = m_Grid_forOutput.Cols.Count - 1; i >= m_Grid_forOutput.Cols.Fixed; i--)
            {
                if (m_Grid.Cols[i].Width == 0) m_Grid_forOutput.Cols.Remove(i);
                else if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("pricecode")) m_Grid_forOutput.Cols.Remove(i);
                else if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("sbdriveid")) m_Grid_forOutput.Cols.Remove(i);
                else if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("assortamountcode")) m_Grid_forOutput.Cols.Remove(i);
            }
            // A caption that starts with a known field name is lower-cased and the name is
            // replaced by a Chinese header, keeping any suffix: Amount02 becomes 数量02. Captions
            // that match no prefix are left unchanged.
            for (int i = m_Grid_forOutput.Cols.Count - 1; i >= m_Grid_forOutput.Cols.Fixed; i--)
            {
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("code")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("code", "编号");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("name")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("name", "项目名称");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("unit")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("unit", "单位");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("calbase")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("calbase", "公式");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("amount")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("amount", "数量");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("fixtureprice")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("fixtureprice", "设备单价");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("price")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("price", "建安单价");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("fixturetotal")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("fixturetotal", "设备合计");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("total")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("total", "建安合计");
                if (m_Grid_forOutput.Cols[i].Caption.ToLower().StartsWith("memo")) m_Grid_forOutput.Cols[i].Caption = m_Grid_forOutput.Cols[i].Caption.ToLower().Replace("memo", "备注");
         
            }
            // The summary grid is filled after the detail grid, before the save dialog opens.
            loadFinalAlldata();
            // The cursor is reset before the save dialog, so the dialog does not show the wait
            // cursor.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            SaveFileDialog saveDialog = new SaveFileDialog();
            saveDialog.Filter = "xls files (*.xls)|*.xls";
            saveDialog.FilterIndex = 1;
            saveDialog.RestoreDirectory = true;
            if (saveDialog.ShowDialog() == DialogResult.OK)
            {
                // Both grids are saved under the same chosen path with different sheet names.
                // IncludeFixedCells writes the header row as well.
                m_Grid_forOutput.SaveExcel(saveDialog.FileName, "分部概算比选", FileFlags.IncludeFixedCells);
                m_Grid_forOutputAll.SaveExcel(saveDialog.FileName, "总概算比选", FileFlags.IncludeFixedCells);
            }
            // The visible grid is refreshed whether or not the save dialog was cancelled.
            m_Grid.UpdateData(true, null, null);
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid);
        }

        #region IPageControl 接口
        public override BaseGrid[] SortedBaseGrid
        {
            get
            {
                BaseGrid[] collection = new BaseGrid[1];
                // Only m_Grid is returned; the hidden export grids are not part of the collection.
                collection[0] = m_Grid;
                return collection;
            }
        }

        #endregion
        private void m_Grid_AfterEdit(object sender, RowColEventArgs e)
        {
            // All edit handling is left to the compare table object, working on m_Grid.
            m_ItemForm.m_PrjModule.m_PrjTableCompare.AfterEdit(m_Grid, e);
        }

        private void btnOnly_Click(object sender, System.EventArgs e)
        {
            btnLoad_Click(null, null);//先加载数据，生成比选数据
            // Reads only selected schemes whose isEndItem is 1. If several match, only the first
            // row is calculated.
            string sql = @"select compareID,CompareName from dbo.ProjTableComparePar where   issel=1 and isEndItem=1";//只读取正比选
            DataTable dt = m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            // With no match, a message asks the user to choose a recommended scheme, and nothing
            // is deleted or calculated.
            if (dt.Rows.Count <= 0)
            {
                MessageBox.Show("请在项目比选参数设置中选择推选项目后计算！");
                return;
            }
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            //删除旧数据
            string isql = @"delete from ProjTableAnalyseAll where CompareID={0}";
            // Deletes only this scheme's ProjTableAnalyseAll rows, so results stored for other
            // schemes stay.
            m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, string.Format(isql, dt.Rows[0][0]));
            // The bound of 0 makes this run exactly once, for dt.Rows[0].
            for (int i = 0; i <=0; i++)
            {

                object compareid = dt.Rows[i][0];

                // The same gated copy from ProjTableCompare into ProjTable as in btnCompute_Click,
                // for this single scheme.
                string sqlItem = @"declare @CompareID int select @CompareID ={0}
                            if exists (select * from dbo.ProjTableComparaColsShow where IsShow =1 and id=1)
                            begin
                            update A set A.CalBase=B.CalBase,A.Amount=B.Amount from  dbo.ProjTableCompare B ,dbo.ProjTable A
                            where A.treeid=B.treeid and CompareID ={0}
                            end
                             
                            if exists (select * from dbo.ProjTableComparaColsShow where IsShow=1 and id=2) 
                            begin 
                            update A set A.price=B.price,A.priceid=B.priceid,A.pricecode=B.pricecode from  dbo.ProjTableCompare B ,dbo.ProjTable A                                        
                            where A.treeid=B.treeid and CompareID ={0}
                            end
                             
                            if exists (select * from dbo.ProjTableComparaColsShow where IsShow=1 and id=4) 
                            begin   
                              update A set A.FixturePrice=B.FixturePrice,A.SBdriveID=B.SBdriveID from  dbo.ProjTableCompare B ,dbo.ProjTable A 
                            where A.treeid=B.treeid and B.SBdriveID<>-1 and CompareID ={0}
                            end
                            if exists (select * from dbo.ProjTableComparaColsShow where IsShow=1 and id=8) 
                            begin 
                            update A 
                            set A.CalBase=B.CalBase,A.amount=B.amount, A.AssortAmountCode=B.AssortAmountCode from  dbo.ProjTableCompare B ,dbo.ProjTable A 
                            where A.treeid=B.treeid and B.AssortAmountCode<>''  and CompareID ={0}
                            end ";
                // Text replacement gives the same result as string.Format here, because {0} is the
                // only placeholder.
                sqlItem = sqlItem.Replace("{0}", compareid.ToString());

                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sqlItem);


                // Same modeless five-step progress window, closed after the calculation.
                ZalbeRex.Dialog.CalculateProcess dlg = new ZalbeRex.Dialog.CalculateProcess(dt.Rows[i][1].ToString());
                dlg.Show();
                dlg.MainBarMax = 5;
                Dialog.StepFunc StepFunc = new ZalbeRex.Dialog.StepFunc(dlg.MainBarStepGo);
                if (m_ItemForm.m_PrjModule.Connection.Database.StartsWith("GS")) m_ItemForm.FuncCalcluteAllCompareSL(StepFunc);
                else m_ItemForm.FuncCalcluteAllCompare(StepFunc);
                dlg.Close();

                            // Copies the inputs and computed totals back into this scheme's
                            // ProjTableCompare rows.
                            string sql5 = @"update A 
                        set   A.CalBase=B.CalBase,
                                                A.Amount=B.Amount ,
                                                A.price=B.price,
                                                A.priceid=B.priceid,
                                                A.pricecode=B.pricecode,
                                                A.SBdriveID=B.SBdriveID,
                                                A.AssortAmountCode=B.AssortAmountCode,
                                                A.Total=B.Total,
                                                A.FixtureTotal=B.FixtureTotal   
                          from  dbo.ProjTableCompare A ,dbo.ProjTable B where A.treeid=B.treeid and A.CompareID={0}";

                sql5 = string.Format(sql5, compareid);
                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sql5);

                // Same database-name and RationSortID choice of summary query as in
                // btnCompute_Click.
                string synthesissql = "";
                if (m_ItemForm.m_PrjModule.Connection.Database.StartsWith("GS"))
                {
                    if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 85000)
                    {
                        synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAll85000"];
                    }
                    else synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAll"];
                }
                else if (m_ItemForm.m_PrjModule.m_PrjProperty.RationSortID == 100) synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAllSD2007"];
                else synthesissql = Resource.Items["201505_ItemCompare_UpdateData_FinalAllSD"];
                synthesissql = synthesissql.Replace("{0}", compareid.ToString())
.Replace("\r\n", "   ").Replace("\t\t", "   ");
                m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, synthesissql);


            }
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            this.m_Grid.UpdateData(true, null, null);
            m_ItemForm.m_PrjModule.m_PrjTableCompare.colsShow(m_Grid);

            // Resets islink on every ProjTableComparaColsShow row, as btnCompute_Click does.
            string sqlComparaColsShow = " update dbo.ProjTableComparaColsShow set islink = 0";
            m_ItemForm.m_PrjModule.ExecuteNonQuery(System.Data.CommandType.Text, sqlComparaColsShow);

        }


    }
}
