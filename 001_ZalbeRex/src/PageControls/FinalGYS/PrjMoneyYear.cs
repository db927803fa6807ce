/*
 * A page control for yearly investment split that lays out a tree grid under a header of spin
 * boxes and buttons. It copies five integer settings between the spin boxes and a shared info
 * object taken from the owning form's module. The grid is bound to the module's yearly data and
 * gets a context toolbar. Before the base calculation, FuncCalcluteAll is bracketed by hooks that
 * save and restore the selected grid row through MYRow. The check button queries each leaf row's
 * yearly percentages in the database and colours the row by the result.
 */
namespace ZalbeRex.PageControls.FinalGYS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Data.SqlClient;
	using System.Resources;
	using Function;
	using C1.Win.C1FlexGrid;
	using System.Data;
	using C1.Win.C1Command;

	public class PrjMoneyYear : ZalbeRex.PageControls.PageControlBase
	{
		private BaseTree m_MoneyYear;
		private Panel pnltitle;
		private Panel pnlMain;
		private Label lblMoneyYear;
		private Label label1;
		private NumericUpDown nupYear;
		private NumericUpDown nupLevel;
		private Button btnBuild;
		private CheckBox ckbShowWhat;
		private CheckBox ckbShowDelete;
		private NumericUpDown nupdepend;
		private NumericUpDown nupPeople;
		private NumericUpDown nupFoundation;
		private Label label4;
		private Label label3;
		private Label label2;
		private Button ckbCheck;

		/// <summary>
		/// Re-read from ItemForm on every access rather than cached, so it always follows whatever
		/// info object the module currently holds.
		/// </summary>
		private ZalbeRex.prjfinalGYS.Prjmoneyinform m_prjMoneyYearInfor
		{
			get{return this.ItemForm.m_PrjModule.m_PrjMoneyYearInfo;}
		}


		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Carries the selected grid row from BeforeFuncCalcluteAll to AfterFuncCalcluteAll; it is
		/// only meaningful between those two calls.
		/// </summary>
		private int MYRow = 1;

		public PrjMoneyYear()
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

		#region 组件设计器生成的代码
		/// <summary>
		/// nupLevel is hidden but still read and written with the other settings. nupYear allows 1
		/// to 25, the same count as the Y1 to Y25 columns summed in ckbCheck_Click.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_MoneyYear = new BaseTree();
			this.pnltitle = new Panel();
			this.nupdepend = new NumericUpDown();
			this.nupPeople = new NumericUpDown();
			this.nupFoundation = new NumericUpDown();
			this.label4 = new Label();
			this.label3 = new Label();
			this.label2 = new Label();
			this.ckbShowDelete = new CheckBox();
			this.btnBuild = new Button();
			this.nupLevel = new NumericUpDown();
			this.nupYear = new NumericUpDown();
			this.label1 = new Label();
			this.lblMoneyYear = new Label();
			this.ckbShowWhat = new CheckBox();
			this.ckbCheck = new Button();
			this.pnlMain = new Panel();
			((System.ComponentModel.ISupportInitialize)(this.m_MoneyYear)).BeginInit();
			this.pnltitle.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nupdepend)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nupPeople)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nupLevel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nupYear)).BeginInit();
			this.pnlMain.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_MoneyYear
			// 
			this.m_MoneyYear.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.m_MoneyYear.AutoResize = false;
			this.m_MoneyYear.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Flat;
			this.m_MoneyYear.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
				"}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
				"xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
				"m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlig" +
				"nFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_MoneyYear.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_MoneyYear.DrawMode = DrawModeEnum.OwnerDraw;
			this.m_MoneyYear.EditOptions = EditFlags.None;
			this.m_MoneyYear.ExtendLastCol = true;
			this.m_MoneyYear.GridCaption = "";
			this.m_MoneyYear.GridName = "";
			this.m_MoneyYear.isFresh = false;
			this.m_MoneyYear.Location = new System.Drawing.Point(0, 0);
			this.m_MoneyYear.Name = "m_MoneyYear";
			this.m_MoneyYear.ParentGrid = null;
			this.m_MoneyYear.PrimaryKeyName = "";
			this.m_MoneyYear.Rows.DefaultSize = 18;
			this.m_MoneyYear.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
			this.m_MoneyYear.ShowCursor = true;
			this.m_MoneyYear.Size = new System.Drawing.Size(768, 432);
			this.m_MoneyYear.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo"+
			"lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDa"+
			"rk,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor"+
			"{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}"+
			"\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tG"+
			"randTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;F"+
			"oreColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2"+
			"{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;"+
			"ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5"+
			"{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_MoneyYear.TabIndex = 4;
			this.m_MoneyYear.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			this.m_MoneyYear.UIElement = null;
			this.m_MoneyYear.UserData = null;
			this.m_MoneyYear.UserData2 = null;
			this.m_MoneyYear.UserData3 = null;
			this.m_MoneyYear.UserData4 = null;
			// 
			// pnltitle
			// 
			this.pnltitle.Controls.Add(this.nupdepend);
			this.pnltitle.Controls.Add(this.nupPeople);
			this.pnltitle.Controls.Add(this.nupFoundation);
			this.pnltitle.Controls.Add(this.label4);
			this.pnltitle.Controls.Add(this.label3);
			this.pnltitle.Controls.Add(this.label2);
			this.pnltitle.Controls.Add(this.ckbShowDelete);
			this.pnltitle.Controls.Add(this.btnBuild);
			this.pnltitle.Controls.Add(this.nupLevel);
			this.pnltitle.Controls.Add(this.nupYear);
			this.pnltitle.Controls.Add(this.label1);
			this.pnltitle.Controls.Add(this.lblMoneyYear);
			this.pnltitle.Controls.Add(this.ckbShowWhat);
			this.pnltitle.Controls.Add(this.ckbCheck);
			this.pnltitle.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnltitle.Location = new System.Drawing.Point(0, 0);
			this.pnltitle.Name = "pnltitle";
			this.pnltitle.Size = new System.Drawing.Size(768, 32);
			this.pnltitle.TabIndex = 5;
			// 
			// nupdepend
			// 
			this.nupdepend.Location = new System.Drawing.Point(464, 3);
			this.nupdepend.Maximum = new decimal(new int[] {
															   8,
															   0,
															   0,
															   0});
			this.nupdepend.Minimum = new decimal(new int[] {
															   1,
															   0,
															   0,
															   0});
			this.nupdepend.Name = "nupdepend";
			this.nupdepend.Size = new System.Drawing.Size(40, 21);
			this.nupdepend.TabIndex = 17;
			this.nupdepend.Value = new decimal(new int[] {
															 2,
															 0,
															 0,
															 0});
			// 
			// nupPeople
			// 
			this.nupPeople.Location = new System.Drawing.Point(360, 3);
			this.nupPeople.Maximum = new decimal(new int[] {
															   8,
															   0,
															   0,
															   0});
			this.nupPeople.Minimum = new decimal(new int[] {
															   1,
															   0,
															   0,
															   0});
			this.nupPeople.Name = "nupPeople";
			this.nupPeople.Size = new System.Drawing.Size(40, 21);
			this.nupPeople.TabIndex = 16;
			this.nupPeople.Value = new decimal(new int[] {
															 1,
															 0,
															 0,
															 0});
			// 
			// nupFoundation
			// 
			this.nupFoundation.Location = new System.Drawing.Point(232, 3);
			this.nupFoundation.Maximum = new decimal(new int[] {
																  8,
																  0,
																  0,
																  0});
			this.nupFoundation.Minimum = new decimal(new int[] {
																   1,
																   0,
																   0,
																   0});
			this.nupFoundation.Name = "nupFoundation";
			this.nupFoundation.Size = new System.Drawing.Size(40, 21);
			this.nupFoundation.TabIndex = 15;
			this.nupFoundation.Value = new decimal(new int[] {
																 2,
																 0,
																 0,
																 0});
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(408, 3);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(48, 26);
			this.label4.TabIndex = 14;
			this.label4.Text = "独立费用级别";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(280, 3);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(80, 26);
			this.label3.TabIndex = 13;
			this.label3.Text = "建设征地和移民安置级别";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(176, 3);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(56, 26);
			this.label2.TabIndex = 12;
			this.label2.Text = "枢纽建筑物级别";
			// 
			// ckbShowDelete
			// 
			this.ckbShowDelete.Checked = true;
			this.ckbShowDelete.CheckState = System.Windows.Forms.CheckState.Checked;
			this.ckbShowDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ckbShowDelete.Location = new System.Drawing.Point(680, 8);
			this.ckbShowDelete.Name = "ckbShowDelete";
			this.ckbShowDelete.Size = new System.Drawing.Size(96, 16);
			this.ckbShowDelete.TabIndex = 11;
			this.ckbShowDelete.Text = "显示已删除";
			// 
			// btnBuild
			// 
			this.btnBuild.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnBuild.Location = new System.Drawing.Point(512, 4);
			this.btnBuild.Name = "btnBuild";
			this.btnBuild.Size = new System.Drawing.Size(40, 23);
			this.btnBuild.TabIndex = 10;
			this.btnBuild.Text = "生成";
			// 
			// nupLevel
			// 
			this.nupLevel.Location = new System.Drawing.Point(744, 8);
			this.nupLevel.Maximum = new decimal(new int[] {
															  5,
															  0,
															  0,
															  0});
			this.nupLevel.Minimum = new decimal(new int[] {
															  1,
															  0,
															  0,
															  0});
			this.nupLevel.Name = "nupLevel";
			this.nupLevel.Size = new System.Drawing.Size(40, 21);
			this.nupLevel.TabIndex = 9;
			this.nupLevel.Value = new decimal(new int[] {
															3,
															0,
															0,
															0});
			this.nupLevel.Visible = false;
			this.nupLevel.ValueChanged += new System.EventHandler(this.nupLevel_ValueChanged);
			// 
			// nupYear
			// 
			this.nupYear.Location = new System.Drawing.Point(128, 5);
			this.nupYear.Maximum = new decimal(new int[] {
															 25,
															 0,
															 0,
															 0});
			this.nupYear.Minimum = new decimal(new int[] {
															 1,
															 0,
															 0,
															 0});
			this.nupYear.Name = "nupYear";
			this.nupYear.Size = new System.Drawing.Size(32, 21);
			this.nupYear.TabIndex = 7;
			this.nupYear.Value = new decimal(new int[] {
														   1,
														   0,
														   0,
														   0});
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(80, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(48, 32);
			this.label1.TabIndex = 6;
			this.label1.Text = "建设工期(年)";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMoneyYear
			// 
			this.lblMoneyYear.Dock = System.Windows.Forms.DockStyle.Left;
			this.lblMoneyYear.Location = new System.Drawing.Point(0, 0);
			this.lblMoneyYear.Name = "lblMoneyYear";
			this.lblMoneyYear.Size = new System.Drawing.Size(80, 32);
			this.lblMoneyYear.TabIndex = 0;
			this.lblMoneyYear.Text = "分年度投资:";
			this.lblMoneyYear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// ckbShowWhat
			// 
			this.ckbShowWhat.Checked = true;
			this.ckbShowWhat.CheckState = System.Windows.Forms.CheckState.Checked;
			this.ckbShowWhat.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ckbShowWhat.Location = new System.Drawing.Point(608, 8);
			this.ckbShowWhat.Name = "ckbShowWhat";
			this.ckbShowWhat.Size = new System.Drawing.Size(72, 16);
			this.ckbShowWhat.TabIndex = 7;
			this.ckbShowWhat.Text = "显示比例";
			// 
			// ckbCheck
			// 
			this.ckbCheck.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ckbCheck.Location = new System.Drawing.Point(560, 4);
			this.ckbCheck.Name = "ckbCheck";
			this.ckbCheck.Size = new System.Drawing.Size(40, 23);
			this.ckbCheck.TabIndex = 26;
			this.ckbCheck.Text = "检查";
			this.ckbCheck.Click += new System.EventHandler(this.ckbCheck_Click);
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.m_MoneyYear);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Location = new System.Drawing.Point(0, 32);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(768, 432);
			this.pnlMain.TabIndex = 6;
			// 
			// PrjMoneyYear
			// 
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.pnltitle);
			this.Name = "PrjMoneyYear";
			this.Size = new System.Drawing.Size(768, 464);
			((System.ComponentModel.ISupportInitialize)(this.m_MoneyYear)).EndInit();
			this.pnltitle.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.nupdepend)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nupPeople)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nupFoundation)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nupLevel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nupYear)).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region 需重载的函数

		/// <summary>
		/// The grid is initialised with the tree setting and yearly data before it is named and
		/// given UI. The "删除" toolbar gets an extra "取消删除" command, registered in the form's
		/// command holder and placed in pnlMain. The header controls and that command are handed to
		/// the grid through UserData and UserData2.
		/// </summary>
		protected override void LoadInitial()
		{
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			base.LoadInitial();

			//预先设置gridview中g_editdataset,以便用此进行数据绑定
			this.m_MoneyYear.InitialBaseGrid(
				this.m_ItemForm.m_PrjTreeSetting,
				this.m_ItemForm.m_PrjModule.m_PrjMoneyYyear);
			this.m_PageName = ZalbeRex.Enum.EnumPageName.MoneyYear;
			this.m_MoneyYear.GridName = m_PageName + "_MoneyYear";

			//UIElement:菜单和CmdHolder
			this.m_MoneyYear.UIElement = new UI.UIElement(this.m_ItemForm.c1CmdHolderItem);
			string name = "删除";
			C1ToolBar toolbar = this.m_MoneyYear.UIElement.CustmerToolBar(name);
			C1CommandLink link = new C1CommandLink();

			C1Command tmpcom = new C1Command();
			tmpcom.Text = "取消删除";
			tmpcom.Name = "取消删除";
			tmpcom.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.ShowHideLeft];
			link = new C1CommandLink(tmpcom);
			link.ButtonLook = ButtonLookFlags.Image | ButtonLookFlags.Text;
			this.m_ItemForm.c1CmdHolderItem.Commands.Add(tmpcom);
			toolbar.CommandLinks.Add(link);
			this.pnlMain.Controls.Add(toolbar);
			this.m_MoneyYear.GridContextMenu = toolbar;
			this.m_MoneyYear.UserData = new Control[]{this.btnBuild,this.nupLevel,this.nupYear,
														 this.ckbShowWhat,this.ckbShowDelete,
														 this.nupdepend ,this.nupFoundation, this.nupPeople};
			this.m_MoneyYear.UserData2 = tmpcom;

			//更新数据
			this.m_prjMoneyYearInfor.UpdateData(false,null,null);
			this.ckbShowWhat.CheckedChanged += new EventHandler(ckbShowWhat_CheckedChanged);
			Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// NumericUpDown.Value throws if the assigned value lies outside Minimum/Maximum. For
		/// example, a stored GYSyear of 30 fails here because nupYear allows at most 25.
		/// </summary>
		protected override void DataFromSource2UI()
		{
			Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			//赋初值
			this.nupLevel.Value = this.m_prjMoneyYearInfor.GYSlevel;
			this.nupYear.Value = this.m_prjMoneyYearInfor.GYSyear;
			this.nupFoundation.Value = this.m_prjMoneyYearInfor.FoundationLevel;
			this.nupPeople.Value = this.m_prjMoneyYearInfor.PeopleLevel;
			this.nupdepend.Value = this.m_prjMoneyYearInfor.DependentLevel;
			base.DataFromSource2UI();
			this.m_MoneyYear.UpdateData(true);
			Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// The spin values are cast to int and written back to the info object. The row built from
		/// table 0 is never added to the table; it only carries the five settings into UpdateData
		/// with state Modified. Any exception is passed to ExceptionFinction instead of
		/// propagating.
		/// </summary>
		protected override void DataFromUI2Source()
		{
			
			try
			{
				this.m_prjMoneyYearInfor.GYSlevel = (int)this.nupLevel.Value;
				this.m_prjMoneyYearInfor.GYSyear = (int)this.nupYear.Value;
				this.m_prjMoneyYearInfor.FoundationLevel = (int)this.nupFoundation.Value;
				this.m_prjMoneyYearInfor.PeopleLevel = (int)this.nupPeople.Value;
				this.m_prjMoneyYearInfor.DependentLevel = (int)this.nupdepend.Value;
				DataRow dr=this.m_prjMoneyYearInfor.m_DataSet.Tables[0].NewRow();
				dr["yearsum"]=this.m_prjMoneyYearInfor.GYSyear;
				dr["nodelevel"]=this.m_prjMoneyYearInfor.GYSlevel;
				dr["FoundationLevel"]=this.m_prjMoneyYearInfor.FoundationLevel;
				dr["PeopleLevel"]=this.m_prjMoneyYearInfor.PeopleLevel;
				dr["DependentLevel"]=this.m_prjMoneyYearInfor.DependentLevel;
				//建设生成参数
				this.m_prjMoneyYearInfor.UpdateData(true,dr,System.Data.DataRowState.Modified);

				
			}
			catch(Exception ex)
			{
				ExceptionFinction.HandleOtherExption(ex);
			}
			
		}

		/// <summary>
		/// Rebinding resets the grid, so the row index is saved first and restored by position
		/// afterwards. The special-delete view is reapplied only when deleted rows are to be
		/// hidden.
		/// </summary>
		private void ckbShowWhat_CheckedChanged(object sender, System.EventArgs e)
		{
			int iRowIndex = this.m_MoneyYear.Row;
			this.m_MoneyYear.BindData(null);
			if(!this.ckbShowDelete.Checked)
			{
				this.m_ItemForm.m_PrjModule.m_PrjMoneyYyear.showSepecialDelete();
			}
			this.m_MoneyYear.Row = iRowIndex;
		}
		
		/// <summary>
		/// Same save and restore of the row as the checkbox handler, but the grid is reloaded with
		/// UpdateData(true) instead of rebound.
		/// </summary>
		protected override void FuncRefreshDataForSelected()
		{
			base.FuncRefreshDataForSelected();
			int iRowIndex = this.m_MoneyYear.Row;
			this.m_MoneyYear.UpdateData(true);
			if(!this.ckbShowDelete.Checked)
			{
				this.m_ItemForm.m_PrjModule.m_PrjMoneyYyear.showSepecialDelete();
			}
			this.m_MoneyYear.Row = iRowIndex;
		}

		protected override void BeforeFuncCalcluteAll()
		{
			base.BeforeFuncCalcluteAll();
			MYRow = this.m_MoneyYear.Row;
		}

		protected override void AfterFuncCalcluteAll()
		{
			base.AfterFuncCalcluteAll();
			this.m_MoneyYear.Row = MYRow;
		}

		/// <summary>
		/// Order matters: summary rows' yearly records are cleared first, then the prepare steps
		/// with arguments 4 and 6 run, then the closing year computation. Any failure is shown
		/// to the user in a message box.
		/// </summary>
		protected override void FuncCalcluteAll()
		{
            try
            {
                // Removes the yearly records of every ProjTable row flagged ISSUM=1, matched by
                // TREEID.
                string SqlInitial1 = "DELETE FROM ProjTableYear WHERE TREEID IN(SELECT TREEID FROM ProjTable WHERE ISSUM=1)";
                this.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, SqlInitial1);
                this.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyYear_Fixture_computePrepare] 4");
                this.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[GS_MoneyYear_Fixture_computePrepare] 6");
                this.ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, "[DBO].[Gs_Compute_TableYear_End]");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);

            }
		}

		private void nupLevel_ValueChanged(object sender, System.EventArgs e)
		{
			if(nupLevel.Value >= 5)
			{
				nupLevel.Value = 5;
			}
		}


		#endregion


		#region 需要重载的属性

		/// <summary>
		/// The page exposes exactly one grid, m_MoneyYear.
		/// </summary>
		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
                BaseGrid[] bsa = new BaseGrid[1];
				bsa[0] = m_MoneyYear;
				return bsa;
			}
		}

		#endregion

		#region 将一些需要根据某个条件改变是否可用的控件屏蔽掉

		/// <summary>
		/// 设置可编辑。操作和视图菜单是否可见
		/// </summary>
		protected override void EnableAllowEdit()
		{
			// Only the five spin boxes and the build button are toggled; the check button and both
			// checkboxes stay as they are.
			base.EnableAllowEdit();
			this.nupdepend.Enabled = true;
			this.nupFoundation.Enabled = true;
			this.nupLevel.Enabled = true;
			this.nupYear.Enabled = true;
			this.nupPeople.Enabled = true;
			this.btnBuild.Enabled = true;
		}

		protected override void DisableAllowEdit()
		{
			base.DisableAllowEdit();
			this.nupdepend.Enabled = false;
			this.nupFoundation.Enabled = false;
			this.nupLevel.Enabled = false;
			this.nupYear.Enabled = false;
			this.nupPeople.Enabled = false;
			this.btnBuild.Enabled = false;
		}

		#endregion

		/// <summary>
		/// Only rows without a first child, i.e. leaves, are checked, and each check costs one
		/// database query. A sum within 1E-4 of zero marks the name cell YellowGreen and collects
		/// the id into sql. Any other sum not equal to 100 marks it red and collects into sql2. A
		/// sum of exactly 100 restores the total-money cell's display colour. For example, Y1=60
		/// and Y2=40 gives a normal row, while Y1=60 alone gives red.
		/// </summary>
		private void ckbCheck_Click(object sender, System.EventArgs e)
		{
			string sql = "";
			string sql2 = "";
			for(int i = this.m_MoneyYear.Rows.Fixed; i < this.m_MoneyYear.Rows.Count; i++)
			{
				string check = "Select Y1+Y2+Y3+Y4+Y5+Y6+Y7+Y8+Y9+Y10+Y11+Y12+Y13+Y14+Y15+Y16+Y17+Y18+Y19+Y20+Y21+Y22+Y23+Y24+Y25 from dbo.ProjTableYear WHERE treeid={0}";
				Node m_node = this.m_MoneyYear.Rows[i].Node.GetNode(NodeTypeEnum.FirstChild);
				if(m_node != null)
				{
					continue;
				}
				// An unreadable tree id becomes -999; such ids, and -900, are coloured but never
				// collected.
				int id = CommonCSharp.Function.ToInt(this.m_MoneyYear[i, PrjMoneyYyear.PrjMoneyYyearCols.colTreeID + this.m_MoneyYear.ColFixed], -999);
				object result = this.m_ItemForm.m_PrjModule.ExecuteScalar(CommandType.Text, String.Format(check, id));
				Color cl = this.m_MoneyYear.GetCellRange(i, PrjMoneyYyear.PrjMoneyYyearCols.coltotalMoney + this.m_MoneyYear.ColFixed).StyleDisplay.BackColor;
				if(Math.Abs(CommonCSharp.Function.ToDouble(result)) <= 1E-4)
				{
					this.m_MoneyYear.GetCellRange(i, PrjMoneyYyear.PrjMoneyYyearCols.colname + this.m_MoneyYear.ColFixed).StyleNew.BackColor = Color.YellowGreen;
					if(id != -900 && id != -999)
					{
						sql = sql + id.ToString() + ",";
					}
				}
				else if(Math.Abs(CommonCSharp.Function.ToDouble(result) - 100.0) > 0)
				{
					this.m_MoneyYear.GetCellRange(i, PrjMoneyYyear.PrjMoneyYyearCols.colname + this.m_MoneyYear.ColFixed).StyleNew.BackColor = Color.Red;
					if(id != -900 && id != -999)
					{
						sql2 = sql2 + id.ToString() + ",";
					}
				}
				else this.m_MoneyYear.GetCellRange(i, PrjMoneyYyear.PrjMoneyYyearCols.colname + this.m_MoneyYear.ColFixed).StyleNew.BackColor = cl;
			}
			if(sql != "")
			{
				// Cancel is the default button, so pressing Enter leaves the data unchanged and
				// the highlighted rows visible.
				if(MessageBox.Show("分年度中存在没有设置投资比例的行,是否设置其全部投资在第一年? \n 选择【确定】完成设置,【取消】查看这些数据", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) == DialogResult.OK)
				{
					// The trailing comma of the id list is closed by -999, e.g. "12,15," becomes
					// "in(12,15,-999)". Every listed row gets Y1=100 and the grid is reloaded.
					string updateSql = "Update ProjTableYear set Y1 =100 where treeid in(" + sql + "-999)";
					this.m_ItemForm.m_PrjModule.ExecuteNonQuery(CommandType.Text, updateSql);
					this.m_MoneyYear.UpdateData(true);
				}
			}
			if(sql2 != "")
			{
				// Rows summing to more than 100 land here too; this only informs, and nothing is
				// changed.
				MessageBox.Show("分年度中存在投资比例之和不足100%的项，请检查设置。", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2);
			}
		}
	}
}
