/*
 * Shows a labour unit-price grid above a settings area that holds a wage-area combo, a
 * living-allowance number box, an allowance tree and a memo box. LoadInitial binds the grid and
 * the tree to the project module and links the tree to the grid and to the settings controls. It
 * then fills the combo with one of three area lists, chosen by the global ration sort ID (100, 200
 * or any other). Stored settings come from the orderid 1 row of PriceManulPara. Each memo edit is
 * written straight back to that same row.
 */
namespace ZalbeRex.PageControls.Manual
{
	using ZalbeRex;
	using ZalbeRex.Enum;
	using ZalbeRex.PageControls;
	using ZalbeRex.Static;
	using C1.Win.C1Command;
	using C1.Win.C1FlexGrid;
	using C1.Win.C1FlexGrid.Util.BaseControls;
	using CommonCSharp;
	using System;
	using System.ComponentModel;
	using System.Data;
	using System.Data.SqlClient;
	using System.Drawing;
	using System.Windows.Forms;
	using UI;
	using VbLibrary;

	public class PManualCalCtrl : PageControlBase
	{

		public BaseTree m_Tree;
		private BaseGrid m_GridManual;
		private Splitter splitter1;
		private Label lblmanPrice;
		private Panel pnlmanprice;
		private Label label1;
		private Label lblAerakind;
		private Label lblliveAdd;
		private ComboBox cmbAerakind;
		private Label lblAddStandard;
		private NumericUpDown NUPliveAdd;
		private Panel pnlManualMemo;
		private Label label2;
		private TextBox txtMemo;
		private Panel panel1;
		private Label lblsum;
		private Panel pnlmandetail01;
		private System.ComponentModel.Container components = null;

		public PManualCalCtrl()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if ((disposing && (this.components != null)))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.m_Tree = new BaseTree();
			this.m_GridManual = new BaseGrid();
			this.splitter1 = new Splitter();
			this.lblmanPrice = new Label();
			this.pnlmanprice = new Panel();
			this.pnlmandetail01 = new Panel();
			this.NUPliveAdd = new NumericUpDown();
			this.cmbAerakind = new ComboBox();
			this.lblliveAdd = new Label();
			this.lblAerakind = new Label();
			this.label1 = new Label();
			this.panel1 = new Panel();
			this.pnlManualMemo = new Panel();
			this.txtMemo = new TextBox();
			this.label2 = new Label();
			this.lblAddStandard = new Label();
			this.lblsum = new Label();
			((ISupportInitialize)(this.m_Tree)).BeginInit();
			((ISupportInitialize)(this.m_GridManual)).BeginInit();
			this.pnlmanprice.SuspendLayout();
			this.pnlmandetail01.SuspendLayout();
			this.NUPliveAdd.BeginInit();
			this.panel1.SuspendLayout();
			this.pnlManualMemo.SuspendLayout();
			this.SuspendLayout();
			//
			//m_Tree
			//
			this.m_Tree.AllowDragging = AllowDraggingEnum.None;
			this.m_Tree.AutoResize = false;
			this.m_Tree.BorderStyle = BorderStyleEnum.Light3D;
			this.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" + ("\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4" + ("{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{" + ("TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t" + "")));
			this.m_Tree.Dock = DockStyle.Top;
			this.m_Tree.DrawMode = DrawModeEnum.OwnerDraw;
			this.m_Tree.EditOptions = EditFlags.None;
			this.m_Tree.ExtendLastCol = true;
			this.m_Tree.GridCaption = "";
			this.m_Tree.GridName = "";
			this.m_Tree.isFresh = false;
			this.m_Tree.Location = new Point(0, 23);
			this.m_Tree.Name = "m_Tree";
			this.m_Tree.ParentGrid = null;
			this.m_Tree.PrimaryKeyName = "ID";
			this.m_Tree.Rows.DefaultSize = 18;
			this.m_Tree.SelectionMode = SelectionModeEnum.RowRange;
			this.m_Tree.ShowCursor = true;
			this.m_Tree.Size = new Size(488, 96);
			this.m_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control" + (";ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor" + (":Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:Highlight" + ("Text;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark" + (",Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor" + ":White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;Fo" + "reColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDa" + "rkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t"))));
			this.m_Tree.TabIndex = 0;
			this.m_Tree.Tree.Column = 1;
			this.m_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_Tree.UIElement = null;
			this.m_Tree.UserData = null;
			this.m_Tree.UserData2 = null;
			this.m_Tree.UserData3 = null;
			this.m_Tree.UserData4 = null;
			//
			//m_GridManual
			//
			this.m_GridManual.AutoResize = false;
			this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" + ("\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4" + ("{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{" + ("TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t" + "")));
			this.m_GridManual.Dock = DockStyle.Fill;
			this.m_GridManual.EditOptions = EditFlags.None;
			this.m_GridManual.ExtendLastCol = true;
			this.m_GridManual.GridCaption = "";
			this.m_GridManual.GridName = "";
			this.m_GridManual.isFresh = false;
			this.m_GridManual.Location = new Point(0, 23);
			this.m_GridManual.Name = "m_GridManual";
			this.m_GridManual.ParentGrid = null;
			this.m_GridManual.PrimaryKeyName = "";
			this.m_GridManual.Rows.DefaultSize = 18;
			this.m_GridManual.ShowCursor = true;
			this.m_GridManual.Size = new Size(848, 201);
			this.m_GridManual.TabIndex = 1;
			this.m_GridManual.UIElement = null;
			this.m_GridManual.UserData = null;
			this.m_GridManual.UserData2 = null;
			this.m_GridManual.UserData3 = null;
			this.m_GridManual.UserData4 = null;
			//
			//splitter1
			//
			this.splitter1.Dock = DockStyle.Top;
			this.splitter1.Location = new Point(0, 224);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new Size(848, 3);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			//
			//lblmanPrice
			//
			this.lblmanPrice.Dock = DockStyle.Top;
			this.lblmanPrice.Location = new Point(0, 0);
			this.lblmanPrice.Name = "lblmanPrice";
			this.lblmanPrice.Size = new Size(848, 23);
			this.lblmanPrice.TabIndex = 3;
			this.lblmanPrice.Text = "人工单价列表";
			this.lblmanPrice.TextAlign = ContentAlignment.MiddleLeft;
			//
			//pnlmanprice
			//
			this.pnlmanprice.Controls.Add(this.m_GridManual);
			this.pnlmanprice.Controls.Add(this.lblmanPrice);
			this.pnlmanprice.Dock = DockStyle.Top;
			this.pnlmanprice.Location = new Point(0, 0);
			this.pnlmanprice.Name = "pnlmanprice";
			this.pnlmanprice.Size = new Size(848, 224);
			this.pnlmanprice.TabIndex = 4;
			//
			//pnlmandetail01
			//
			this.pnlmandetail01.Controls.Add(this.NUPliveAdd);
			this.pnlmandetail01.Controls.Add(this.cmbAerakind);
			this.pnlmandetail01.Controls.Add(this.lblliveAdd);
			this.pnlmandetail01.Controls.Add(this.lblAerakind);
			this.pnlmandetail01.Controls.Add(this.label1);
			this.pnlmandetail01.Controls.Add(this.panel1);
			this.pnlmandetail01.Controls.Add(this.lblsum);
			this.pnlmandetail01.Dock = DockStyle.Fill;
			this.pnlmandetail01.Location = new Point(0, 227);
			this.pnlmandetail01.Name = "pnlmandetail01";
			this.pnlmandetail01.Size = new Size(848, 309);
			this.pnlmandetail01.TabIndex = 5;
			//
			//NUPliveAdd
			//
			this.NUPliveAdd.DecimalPlaces = 2;
			this.NUPliveAdd.Location = new Point(400, 32);
			this.NUPliveAdd.Name = "NUPliveAdd";
			this.NUPliveAdd.Size = new Size(104, 21);
			this.NUPliveAdd.TabIndex = 11;
			this.NUPliveAdd.Value = new decimal(new int[] {
							10,
							0,
							0,
							0});
			//
			//cmbAerakind
			//
			this.cmbAerakind.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbAerakind.Location = new Point(112, 32);
			this.cmbAerakind.Name = "cmbAerakind";
			this.cmbAerakind.Size = new Size(121, 20);
			this.cmbAerakind.TabIndex = 7;
			//
			//lblliveAdd
			//
			this.lblliveAdd.Location = new Point(320, 32);
			this.lblliveAdd.Name = "lblliveAdd";
			this.lblliveAdd.Size = new Size(72, 23);
			this.lblliveAdd.TabIndex = 6;
			this.lblliveAdd.Text = "生活补贴";
			//
			//lblAerakind
			//
			this.lblAerakind.Location = new Point(16, 32);
			this.lblAerakind.Name = "lblAerakind";
			this.lblAerakind.Size = new Size(80, 23);
			this.lblAerakind.TabIndex = 5;
			this.lblAerakind.Text = "工资区类别";
			//
			//label1
			//
			this.label1.Dock = DockStyle.Top;
			this.label1.Location = new Point(0, 0);
			this.label1.Name = "label1";
			this.label1.Size = new Size(848, 23);
			this.label1.TabIndex = 4;
			this.label1.Text = "人工单价设置";
			this.label1.TextAlign = ContentAlignment.MiddleLeft;
			//
			//panel1
			//
			this.panel1.Controls.Add(this.pnlManualMemo);
			this.panel1.Controls.Add(this.m_Tree);
			this.panel1.Controls.Add(this.lblAddStandard);
			this.panel1.Location = new Point(16, 72);
			this.panel1.Name = "panel1";
			this.panel1.Size = new Size(488, 224);
			this.panel1.TabIndex = 13;
			//
			//pnlManualMemo
			//
			this.pnlManualMemo.Controls.Add(this.txtMemo);
			this.pnlManualMemo.Controls.Add(this.label2);
			this.pnlManualMemo.Dock = DockStyle.Fill;
			this.pnlManualMemo.Location = new Point(0, 119);
			this.pnlManualMemo.Name = "pnlManualMemo";
			this.pnlManualMemo.Size = new Size(488, 105);
			this.pnlManualMemo.TabIndex = 12;
			//
			//txtMemo
			//
			this.txtMemo.Dock = DockStyle.Fill;
			this.txtMemo.Location = new Point(0, 23);
			this.txtMemo.Multiline = true;
			this.txtMemo.Name = "txtMemo";
			this.txtMemo.Size = new Size(488, 82);
			this.txtMemo.TabIndex = 1;
			this.txtMemo.Text = "";
			//
			//label2
			//
			this.label2.Dock = DockStyle.Top;
			this.label2.Location = new Point(0, 0);
			this.label2.Name = "label2";
			this.label2.Size = new Size(488, 23);
			this.label2.TabIndex = 0;
			this.label2.Text = " 人工计算描述：";
			this.label2.TextAlign = ContentAlignment.MiddleLeft;
			//
			//lblAddStandard
			//
			this.lblAddStandard.Dock = DockStyle.Top;
			this.lblAddStandard.Location = new Point(0, 0);
			this.lblAddStandard.Name = "lblAddStandard";
			this.lblAddStandard.Size = new Size(488, 23);
			this.lblAddStandard.TabIndex = 9;
			this.lblAddStandard.Text = "津贴标准";
			//
			//lblsum
			//
			this.lblsum.Location = new Point(256, 32);
			this.lblsum.Name = "lblsum";
			this.lblsum.Size = new Size(416, 23);
			this.lblsum.TabIndex = 14;
			this.lblsum.Visible = false;
			//
			//PManualCalCtrl
			//
			this.Controls.Add(this.pnlmandetail01);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.pnlmanprice);
			this.Name = "PManualCalCtrl";
			this.Size = new Size(848, 536);
			((ISupportInitialize)(this.m_Tree)).EndInit();
			((ISupportInitialize)(this.m_GridManual)).EndInit();
			this.pnlmanprice.ResumeLayout(false);
			this.pnlmandetail01.ResumeLayout(false);
			this.NUPliveAdd.EndInit();
			this.panel1.ResumeLayout(false);
			this.pnlManualMemo.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		protected override void LoadInitial()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.LoadInitial();

			// Both grids are bound to the project module before their names, parent link and
			// UserData slots are set below.
			this.m_GridManual.InitialBaseGrid(this.ItemForm.m_PrjGridSetting, this.ItemForm.m_PrjModule.m_PrjManual);
			this.m_Tree.InitialBaseTree(this.ItemForm.m_PrjTreeSetting, this.ItemForm.m_PrjModule.m_PrjManualCal);

			this.m_PageName = ZalbeRex.Enum.EnumPageName.ManualCalSD;
			this.m_Tree.GridName = this.m_PageName;

			// Allowance edits are handled by the module's manual-calculation object, which is
			// reached through the tree's data access.
			this.NUPliveAdd.ValueChanged +=new EventHandler(m_Tree.PrjDataAccess.TheModule.m_PrjManualCal.NUPliveAdd_ValueChanged);
			this.NUPliveAdd.KeyPress +=new KeyPressEventHandler(m_Tree.PrjDataAccess.TheModule.m_PrjManualCal.NUPliveAdd_KeyPress);
		
			this.m_Tree.GridName = ZalbeRex.Enum.EnumPageName.ManualCal + "_Detail"; 
			this.m_Tree.ParentGrid = this.m_GridManual;
			// The tree carries the combo, the number box and the sum label in its UserData slots,
			// so code that receives the tree can reach these controls.
			this.m_Tree.UserData = this.cmbAerakind;
			this.m_Tree.UserData2 = this.NUPliveAdd;
			this.m_Tree.UserData3 = this.lblsum;

			bool mydgm100 = false;
			bool mydgm200 = false;
			// Sort ID 100 gets a six-entry list and hides the tree and every allowance control.
			if ((this.m_ItemForm.m_PrjModule.m_PrjManual.TheGlobalRationSort.ID == 100)) //定额相关部分
			{
				mydgm100 = true;
				this.cmbAerakind.Items.AddRange(new object[] { "一般地区", "一类区", "二类区", "三类区", "四类区", "西藏" });
				this.NUPliveAdd.Visible = false;
				this.m_Tree.Visible = false;
				this.lblAddStandard.Visible = false;
				this.lblliveAdd.Visible = false;
				this.lblsum.Visible = false;

			}
			else if ((this.m_ItemForm.m_PrjModule.m_PrjManual.TheGlobalRationSort.ID == 200)) //概算相关部分
			{
				// Sort ID 200 gets a nine-entry list and also hides the tree, but it shows the sum
				// label used for cross-area settings.
				mydgm200 = true;
				this.cmbAerakind.Items.AddRange(new object[] { "一般地区", "一类区", "二类区", "三类区","四类区","五类区/西藏二类","六类区/西藏三类","西藏四类","跨区设置" });
				this.NUPliveAdd.Visible = false;
				this.m_Tree.Visible = false;
				this.lblAddStandard.Visible = false;
				this.lblliveAdd.Visible = false;
				this.lblsum.Visible = true;
			}
			else
			{
				// Any other sort ID keeps the tree and the allowance controls visible.
				this.cmbAerakind.Items.AddRange(new object[] { "六类区", "七类区", "八类区", "九类区", "十类区", "十一类区" });
			}

			// The number box starts disabled. It is enabled again below only when a stored code of
			// 11 is found in the other-sort branch.
			this.NUPliveAdd.Enabled = false;

			this.m_GridManual.GridName = ZalbeRex.Enum.EnumPageName.ManualCal + "_Main";
			this.m_GridManual.UIElement = new UI.UIElement(this.ItemForm.c1CmdHolderItem);
			this.m_PrjUIElement = this.m_GridManual.UIElement;
			this.m_GridManual.TheClipFormatFormatEnum = ClipBoardFormatEnum.ManualMain;

			// The same add/delete toolbar is added to the page and also serves as the grid's
			// context menu.
			C1ToolBar setup = this.m_GridManual.UIElement.CustmerToolBar("添加|删除");

			if(this.m_PrjUIElement != null)
				this.Controls.Add(setup);

			this.m_GridManual.GridContextMenu = setup;
			this.m_PrjUIElement.COMM_COPY.Visible = false;
			this.m_PrjUIElement.COMM_PASTE.Visible = false;

			string strvalue = "select areakind,addnum,memo from dbo.PriceManulPara where orderid=1";
			// Rows[0] is read with no check, so a PriceManulPara row with orderid 1 must exist or
			// loading throws.
			DataTable dt = this.m_Tree.PrjDataAccess.TheModule.ExecuteDataset(CommandType.Text,strvalue).Tables[0];
			int mareakind = CommonCSharp.Function.ToInt(dt.Rows[0][0].ToString(), 6, false);
			double maddnum = CommonCSharp.Function.ToDouble(dt.Rows[0][1].ToString(), 10d, false);
			string name="";
			// Stored area codes begin at 6, which maps to the first entry of each list. For
			// example, code 9 gives "三类区" under sort 100 or 200 and "九类区" otherwise. A code with
			// no match leaves name empty.
			if(mydgm100)
			{
				if(mareakind==6)
					name ="一般地区";
				if(mareakind==7)
					name ="一类区";
				if(mareakind==8)
					name ="二类区";
				if(mareakind==9)
					name ="三类区";
				if(mareakind==10)
					name ="四类区";
				if(mareakind==11)
					name ="西藏";			
				
			}
			else if(mydgm200)
			{
				if(mareakind==6)
					name ="一般地区";
				if(mareakind==7)
					name ="一类区";
				if(mareakind==8)
					name ="二类区";
				if(mareakind==9)
					name ="三类区";
				if(mareakind==10)
					name ="四类区";
				if(mareakind==11)
					name ="五类区/西藏二类";
				if(mareakind==12)
					name ="六类区/西藏三类";
				if(mareakind==13)
					name ="西藏四类";
				if(mareakind==14)
				{
					name ="跨区设置";
					// Only the cross-area code 14 fills the sum label, using text built by the
					// module.
					this.lblsum.Text = this.m_Tree.PrjDataAccess.TheModule.m_PrjManualCal.getSumlbl();
				}
			}
			else
			{

				if(mareakind==6)
					name ="六类区";
				if(mareakind==7)
					name ="七类区";
				if(mareakind==8)
					name ="八类区";
				if(mareakind==9)
					name ="九类区";
				if(mareakind==10)
					name ="十类区";
				if(mareakind==11)
				{
					name ="十一类区";
					// The living allowance can be edited here only for code 11, the last area in
					// this list.
					this.NUPliveAdd.Enabled = true;
				}
			}

			// The combo text is set before its SelectedIndexChanged handler is attached, so
			// loading does not start a recalculation.
			this.cmbAerakind.Text = name;
			this.NUPliveAdd.Value =Convert.ToDecimal(maddnum);
			// An empty stored memo is replaced by template text for the current sort. Because
			// TextChanged is attached only afterwards, the template is saved only once the user
			// edits it.
			if(dt.Rows[0]["Memo"].ToString().Trim().Equals(""))
				if((this.m_ItemForm.m_PrjModule.m_PrjManual.TheGlobalRationSort.ID == 100)) //定额相关部分
					this.txtMemo.Text ="    ××水电站工程位于××省××县，属××类工资区。根据发改办能源【2008】1250号文规定，人工预算单价计算如下：";
				else if( (this.m_ItemForm.m_PrjModule.m_PrjManual.TheGlobalRationSort.ID == 200)) //概算相关部分
					this.txtMemo.Text = "    ××水电站工程位于××省××县，属××类工资区。根据国家能源局国能新能【2014】359号文规定，人工预算单价计算如下：";
				else
					this.txtMemo.Text = "    ××水电站工程位于××省××县，属××类工资区,生活费补贴为×%，边远地区类别为×类。根据国家经济贸易委员2002年第78号公告规定，人工预算单价计算如下：";
			else
				this.txtMemo.Text = dt.Rows[0]["Memo"].ToString();
			this.txtMemo.TextChanged +=new EventHandler(txtMemo_TextChanged);
			this.cmbAerakind.SelectedIndexChanged +=new EventHandler(m_Tree.PrjDataAccess.TheModule.m_PrjManualCal.cmbAerakind_SelectedIndexChanged);
			Cursor.Current = Cursors.Default;
		}

		protected override void DataFromSource2UI()
		{
			Cursor.Current = Cursors.WaitCursor;
			base.DataFromSource2UI();
			this.m_GridManual.UpdateData();
			this.m_Tree.UpdateData();
			Cursor.Current = Cursors.Default;
		}

		protected override void DoSomeWhenClosing()
		{
		}

		protected override void FuncRefreshDataForSelected()
		{
			// The selected grid row is remembered so that it can be restored after the grid data
			// is refreshed.
			int lastRow = this.m_GridManual.Row;

			base.FuncRefreshDataForSelected();
			this.m_GridManual.UpdateData();
			this.m_GridManual.Row = lastRow;
		}

		protected override void FuncCalcluteAll()
		{
			// Recalculate-all reuses the module's area-changed handler, passing null for both
			// sender and args.
			this.ItemForm.m_PrjModule.m_PrjManualCal.cmbAerakind_SelectedIndexChanged(null,null);
		}

		private void setup_Click(object sender, ClickEventArgs e)
		{

		}


		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// The main grid comes first and the tree second.
				BaseGrid[]  gridLists = new BaseGrid[2];
				gridLists[0] = this.m_GridManual;              
				gridLists[1] = this.m_Tree;
			 
				return gridLists;
			}
		}

		protected override void EnableAllowEdit()
		{
			base.EnableAllowEdit();
			// This enables the number box whatever area is selected, unlike the code-11 rule used
			// when loading.
			this.cmbAerakind.Enabled = true;
			this.NUPliveAdd.Enabled = true;
		}

		protected override void DisableAllowEdit()
		{
			base.DisableAllowEdit();
			this.cmbAerakind.Enabled = false;
			this.NUPliveAdd.Enabled = false;
		}

		//人工备注
		private void txtMemo_TextChanged(object sender, EventArgs e)
		{
			// Every keystroke runs one UPDATE. Single quotes are doubled so the text stays inside
			// the SQL string literal.
			string strvalue = "Update  dbo.PriceManulPara  SET Memo='{0}' where orderid=1";
			this.m_Tree.PrjDataAccess.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(strvalue,this.txtMemo.Text.Replace("'", "''")));			
		}


	}
}
