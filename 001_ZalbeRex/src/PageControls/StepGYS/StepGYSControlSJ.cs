/*
 * Hosts a machinery and installation sheet in the main area, with a price list panel below it
 * whose selected row is applied to that sheet. LoadInitial builds the price list, fills the
 * category combo and creates five sheet controls, but only machineFix goes into the visible
 * panel2. The other four sit on tab pages that tblStepGys never adds. getCurPage returns
 * machineFix, so permission refresh and price application both reach the machine-fix data. The
 * category combo and the keyword box each narrow the shared price table, Command_DownUp collapses
 * or restores the bottom panel, and FuncCalcluteAll recalculates all five sheets.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
using UI;//uiresource
using VbLibrary;
using ZalbeRex.Static;
using ZalbeRex.Function;
namespace ZalbeRex.PageControls.StepGYS
{
	//===========================================
	//Project Name: StepGYS.dll
	//File: StepGYSControl.cs
	//Description:计算步骤分类控制类:建筑直接费、机械直接费、安装工程直接费
	//Create Date:2003.8.X
	//===========================================
	/// <summary>
	/// StepGYSControl 的摘要说明。
	/// </summary>
	public class StepGYSControlSJ:PageControlBase
	{
		//===========================================
		//class object
		//===========================================
		#region Design Code
		private Crownwood.Magic.Controls.TabControl tblStepGys;
		private Crownwood.Magic.Controls.TabPage tblpageFoundation;
		private Crownwood.Magic.Controls.TabPage tblpageMachineFix;
		private Crownwood.Magic.Controls.TabPage tblpageSteelFix;
		private Crownwood.Magic.Controls.TabPage tblpageTempFee;
		private System.Windows.Forms.Splitter splitter1;

		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion

		#region 组件设计器生成的代码
		private C1.Win.C1Command.C1CommandHolder c1CommandHolder1;
		private System.Windows.Forms.Label label1;
		public System.Windows.Forms.ComboBox comboBox1;
		private System.Windows.Forms.Panel panelPriceGrid;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox textCalBase;
		private C1.Win.C1Command.C1CommandLink c1CommandLink2;
		/// <summary>
		/// Created in LoadInitial; the combo handler, the filter box and the price button all
		/// assume it already exists.
		/// </summary>
		private ListPriceControl listPrice = null;
		private C1.Win.C1Command.C1Command Command_Suit;
		public System.Windows.Forms.CheckBox checkBoxRealTime;
		private System.Windows.Forms.TextBox txtFilter;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button Command_Suita;
		private C1.Win.C1Command.C1Command Command_DownUp;
		/// <summary>
		/// True while panel1 is collapsed to zero height; it starts false because the panel opens
		/// at its designer height.
		/// </summary>
		private bool isDown = false;
		private FoundationContro foudation = null;
		public MachineFixControl machineFix = null;
		private SteelFixControl SteelFix = null;
		private TempFeeControl TempFee = null;
		private EnvProtectEng EnvFee=null;
		private Crownwood.Magic.Controls.TabPage tblEnvProtected;
		private System.Windows.Forms.Panel panel2;
		public StepGYSControlSJ()
		{
			// 该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
		}
	
		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		/// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
		protected override void Dispose( bool disposing )
		{
			// Components are disposed only on an explicit Dispose, not from a finalizer.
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.tblStepGys = new Crownwood.Magic.Controls.TabControl();
			this.tblpageMachineFix = new Crownwood.Magic.Controls.TabPage();
			this.tblpageTempFee = new Crownwood.Magic.Controls.TabPage();
			this.tblpageFoundation = new Crownwood.Magic.Controls.TabPage();
			this.tblEnvProtected = new Crownwood.Magic.Controls.TabPage();
			this.tblpageSteelFix = new Crownwood.Magic.Controls.TabPage();
			this.label3 = new System.Windows.Forms.Label();
			this.txtFilter = new System.Windows.Forms.TextBox();
			this.checkBoxRealTime = new System.Windows.Forms.CheckBox();
			this.c1CommandHolder1 = new C1.Win.C1Command.C1CommandHolder();
			this.Command_Suit = new C1.Win.C1Command.C1Command();
			this.Command_DownUp = new C1.Win.C1Command.C1Command();
			this.textCalBase = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.comboBox1 = new System.Windows.Forms.ComboBox();
			this.panelPriceGrid = new System.Windows.Forms.Panel();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.c1CommandLink2 = new C1.Win.C1Command.C1CommandLink();
			this.panel1 = new System.Windows.Forms.Panel();
			this.Command_Suita = new System.Windows.Forms.Button();
			this.panel2 = new System.Windows.Forms.Panel();
			((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).BeginInit();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tblStepGys
			// 
			this.tblStepGys.BoldSelectedPage = true;
			this.tblStepGys.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(134)));
			this.tblStepGys.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.tblStepGys.Location = new System.Drawing.Point(80, 20);
			this.tblStepGys.Name = "tblStepGys";
			this.tblStepGys.PositionTop = true;
			this.tblStepGys.RecordFocus = false;
			this.tblStepGys.SelectedIndex = 0;
			this.tblStepGys.SelectedTab = this.tblpageMachineFix;
			this.tblStepGys.Size = new System.Drawing.Size(532, 92);
			this.tblStepGys.TabIndex = 0;
			this.tblStepGys.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																						 this.tblpageMachineFix});
			// 
			// tblpageMachineFix
			// 
			this.tblpageMachineFix.Location = new System.Drawing.Point(0, 0);
			this.tblpageMachineFix.Name = "tblpageMachineFix";
			this.tblpageMachineFix.Size = new System.Drawing.Size(532, 67);
			this.tblpageMachineFix.TabIndex = 1;
			this.tblpageMachineFix.Title = "机电设备及安装工程";
			// 
			// tblpageTempFee
			// 
			this.tblpageTempFee.Location = new System.Drawing.Point(0, 0);
			this.tblpageTempFee.Name = "tblpageTempFee";
			this.tblpageTempFee.Selected = false;
			this.tblpageTempFee.Size = new System.Drawing.Size(832, 291);
			this.tblpageTempFee.TabIndex = 3;
			this.tblpageTempFee.Title = "施工辅助工程";
			// 
			// tblpageFoundation
			// 
			this.tblpageFoundation.Location = new System.Drawing.Point(0, 0);
			this.tblpageFoundation.Name = "tblpageFoundation";
			this.tblpageFoundation.Selected = false;
			this.tblpageFoundation.Size = new System.Drawing.Size(832, 291);
			this.tblpageFoundation.TabIndex = 0;
			this.tblpageFoundation.Title = "建筑工程";
			// 
			// tblEnvProtected
			// 
			this.tblEnvProtected.Location = new System.Drawing.Point(0, 0);
			this.tblEnvProtected.Name = "tblEnvProtected";
			this.tblEnvProtected.Selected = false;
			this.tblEnvProtected.Size = new System.Drawing.Size(832, 291);
			this.tblEnvProtected.TabIndex = 4;
			this.tblEnvProtected.Title = "环境保护工程";
			// 
			// tblpageSteelFix
			// 
			this.tblpageSteelFix.Location = new System.Drawing.Point(0, 0);
			this.tblpageSteelFix.Name = "tblpageSteelFix";
			this.tblpageSteelFix.Selected = false;
			this.tblpageSteelFix.Size = new System.Drawing.Size(832, 291);
			this.tblpageSteelFix.TabIndex = 2;
			this.tblpageSteelFix.Title = "金属结构设备及安装工程";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(288, 4);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(72, 23);
			this.label3.TabIndex = 11;
			this.label3.Text = "关键字查询";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtFilter
			// 
			this.txtFilter.BackColor = System.Drawing.SystemColors.Info;
			this.txtFilter.Location = new System.Drawing.Point(364, 4);
			this.txtFilter.Name = "txtFilter";
			this.txtFilter.Size = new System.Drawing.Size(152, 21);
			this.txtFilter.TabIndex = 10;
			this.txtFilter.Text = "";
			this.txtFilter.TextChanged += new System.EventHandler(this.txtFilter_TextChanged);
			// 
			// checkBoxRealTime
			// 
			this.checkBoxRealTime.Cursor = System.Windows.Forms.Cursors.Default;
			this.checkBoxRealTime.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.checkBoxRealTime.ForeColor = System.Drawing.Color.Red;
			this.checkBoxRealTime.Location = new System.Drawing.Point(524, 4);
			this.checkBoxRealTime.Name = "checkBoxRealTime";
			this.checkBoxRealTime.Size = new System.Drawing.Size(172, 24);
			this.checkBoxRealTime.TabIndex = 7;
			this.checkBoxRealTime.Text = "实时计算(影响速度)";
			// 
			// c1CommandHolder1
			// 
			this.c1CommandHolder1.Commands.Add(this.Command_Suit);
			this.c1CommandHolder1.Commands.Add(this.Command_DownUp);
			this.c1CommandHolder1.Owner = this;
			// 
			// Command_Suit
			// 
			this.Command_Suit.Name = "Command_Suit";
			this.Command_Suit.Text = "套价";
			// 
			// Command_DownUp
			// 
			this.Command_DownUp.Name = "Command_DownUp";
			this.Command_DownUp.Text = "最小";
			this.Command_DownUp.Click += new C1.Win.C1Command.ClickEventHandler(this.Command_Down_Click);
			// 
			// textCalBase
			// 
			this.textCalBase.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.textCalBase.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
			this.textCalBase.Location = new System.Drawing.Point(676, 4);
			this.textCalBase.Name = "textCalBase";
			this.textCalBase.Size = new System.Drawing.Size(72, 21);
			this.textCalBase.TabIndex = 4;
			this.textCalBase.Text = "";
			this.textCalBase.Visible = false;
			// 
			// label2
			// 
			this.label2.ForeColor = System.Drawing.SystemColors.HotTrack;
			this.label2.Location = new System.Drawing.Point(756, 0);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(56, 23);
			this.label2.TabIndex = 3;
			this.label2.Text = "计算数量";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.label2.Visible = false;
			// 
			// label1
			// 
			this.label1.ForeColor = System.Drawing.Color.Black;
			this.label1.Location = new System.Drawing.Point(0, 4);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(40, 24);
			this.label1.TabIndex = 1;
			this.label1.Text = "分类";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// comboBox1
			// 
			this.comboBox1.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
			this.comboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBox1.ForeColor = System.Drawing.Color.Black;
			this.comboBox1.Location = new System.Drawing.Point(40, 4);
			this.comboBox1.Name = "comboBox1";
			this.comboBox1.Size = new System.Drawing.Size(152, 20);
			this.comboBox1.TabIndex = 2;
			this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
			// 
			// panelPriceGrid
			// 
			this.panelPriceGrid.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.panelPriceGrid.Location = new System.Drawing.Point(0, 32);
			this.panelPriceGrid.Name = "panelPriceGrid";
			this.panelPriceGrid.Size = new System.Drawing.Size(832, 120);
			this.panelPriceGrid.TabIndex = 1;
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Location = new System.Drawing.Point(0, 316);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(832, 4);
			this.splitter1.TabIndex = 2;
			this.splitter1.TabStop = false;
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.Command_Suita);
			this.panel1.Controls.Add(this.checkBoxRealTime);
			this.panel1.Controls.Add(this.txtFilter);
			this.panel1.Controls.Add(this.label3);
			this.panel1.Controls.Add(this.comboBox1);
			this.panel1.Controls.Add(this.label1);
			this.panel1.Controls.Add(this.panelPriceGrid);
			this.panel1.Controls.Add(this.label2);
			this.panel1.Controls.Add(this.textCalBase);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel1.Location = new System.Drawing.Point(0, 320);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(832, 152);
			this.panel1.TabIndex = 3;
			// 
			// Command_Suita
			// 
			this.Command_Suita.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.Command_Suita.ForeColor = System.Drawing.Color.Red;
			this.Command_Suita.Location = new System.Drawing.Point(200, 4);
			this.Command_Suita.Name = "Command_Suita";
			this.Command_Suita.Size = new System.Drawing.Size(76, 24);
			this.Command_Suita.TabIndex = 12;
			this.Command_Suita.Text = "套价(&T)";
			this.Command_Suita.Click += new System.EventHandler(this.Command_Suita_Click);
			// 
			// panel2
			// 
			this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel2.Location = new System.Drawing.Point(0, 0);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(832, 316);
			this.panel2.TabIndex = 4;
			// 
			// StepGYSControlSJ
			// 
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.tblStepGys);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panel1);
			this.Name = "StepGYSControlSJ";
			this.Size = new System.Drawing.Size(832, 472);
			((System.ComponentModel.ISupportInitialize)(this.c1CommandHolder1)).EndInit();
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		#endregion

		#region user method
	
	
		/// <summary>
		/// The order of steps matters here: listPrice must exist before SelectedIndex is set at the
		/// end of the combo fill, because that assignment raises comboBox1_SelectedIndexChanged,
		/// which reloads listPrice.
		/// </summary>
		protected override void LoadInitial()
		{
			Cursor.Current=Cursors.WaitCursor;
			WinUtility.ChangeUserControlUI(this);

			tblStepGys.SelectionChanging+=new EventHandler(tblStepGys_SelectionChanging);
			tblStepGys.SelectionChanged+=new EventHandler(tblStepGys_SelectionChanged);
			Command_DownUp.Image=(Image)UIResource.ImageList.Images[UIResourceIndex.downarrow];
			Command_Suit.Image= (Image)UIResource.ImageList.Images[UIResourceIndex.MatchFee];
			//-----------------------------------------------------
			listPrice =new ListPriceControl();
			listPrice.Dock=DockStyle.Fill;
			listPrice.ItemForm=ItemForm;
			listPrice.m_PageName="单价清单";
			// The grid is bound to m_PrjLstPrice, the same table whose default view
			// txtFilter_TextChanged filters, so typed keywords narrow this grid.
			listPrice.m_GridPrice.InitialBaseGrid(null,ItemForm.m_PrjModule.m_PrjLstPrice);
			//------

			this.panelPriceGrid.Controls.Add(listPrice);
			listPrice.OnRowDoubleClicked +=new RowDoubleClicked(listPrice_OnRowDoubleClicked);
			//------

			this.comboBox1.Items.Add(PriceType.ConstructPrice);
			this.comboBox1.Items.Add(PriceType.InstallPrice);
			this.comboBox1.Items.Add(PriceType.SemiPrice);
			this.comboBox1.Items.Add(PriceType.SslPrice);
			this.comboBox1.Items.Add(PriceType.NonePrice);
			
			this.comboBox1.SelectedIndex = 0;
			//add steppage
			
				foudation =new FoundationContro();

			foudation.ItemForm=ItemForm;
			foudation.CandoFlag =CanDoEnum.buildFeeCac;
			foudation.Dock=DockStyle.Fill;
			this.tblpageFoundation.Controls.Add(foudation);

		
			machineFix =new MachineFixControl();
			machineFix.ItemForm=ItemForm;
			machineFix.CandoFlag=CanDoEnum.machineFeeCac;
			machineFix.Dock=DockStyle.Fill;
			// Only this sheet is added to the form's own area; the other sheets are placed on tab
			// pages that are not in tblStepGys.TabPages.
			this.panel2.Controls.Add(machineFix);


				SteelFix =new SteelFixControl();

			SteelFix.ItemForm=ItemForm;
			SteelFix.CandoFlag=CanDoEnum.steelFeeCac;
			SteelFix.Dock=DockStyle.Fill;
			this.tblpageSteelFix.Controls.Add(SteelFix);


				TempFee =new TempFeeControl();
			TempFee.ItemForm=ItemForm;
			TempFee.CandoFlag=CanDoEnum.tempFeeCac;
			TempFee.Dock=DockStyle.Fill;
			this.tblpageTempFee.Controls.Add(TempFee);


			EnvFee =new EnvProtectEng();
			
			EnvFee.ItemForm=ItemForm;
			EnvFee.CandoFlag=CanDoEnum.envFee;
			EnvFee.Dock=DockStyle.Fill;
			this.tblEnvProtected.Controls.Add(EnvFee);

			// The hidden textCalBase box is handed to the machine-fix grid through UserData as the
			// quantity box for real-time calculation.
			ItemForm.m_PrjModule.m_PrjStepMachineFix.TheGrid.UserData=textCalBase; //实时计算的数量框
			
			tblStepGys.SelectedIndex=0;
		
			// Each sheet gets this control as UserData so it can reach back to the price panel and
			// its options.
			foudation.UserData=this;
			machineFix.UserData=this;
			SteelFix.UserData=this;
			TempFee.UserData=this;
			EnvFee.UserData=this;
			Cursor.Current=Cursors.Default;
		}
		/// <summary>
		/// Set-only. True collapses the price panel if it is open, and false reopens it if it is
		/// collapsed, so repeated sets never toggle twice. The splitter and the price grid are
		/// disabled while the value is true.
		/// </summary>
		public bool ComposeMode
		{
			set
			{
				if(!isDown)
					if(value)
						Command_Down_Click(null,null);
				if(isDown)
					if(!value)
						Command_Down_Click(null,null);
				this.splitter1.Enabled = !value;
				this.panelPriceGrid.Enabled = !value;
			}
		}

		public override void PurviewAuthentication()
		{
			ChangeCando();
			UpdateDriveFeeCommand();
		}
		/// <summary>
		/// Needs machineFix and SteelFix to exist, so it must run after LoadInitial. Both sheets
		/// receive the same list, which is null when the query returns no rows or fails.
		/// </summary>
		public void UpdateDriveFeeCommand()
		{
			
			ArrayList cmdDriveFees=GenDriveFeeCmd();
			machineFix.cmdDriveFees=cmdDriveFees;
			SteelFix.cmdDriveFees=cmdDriveFees;
		}
		
		private void ChangeCando()
		{
			PageControlBase controlBase = getCurPage();
			if (controlBase==null) 
				return;
			
			controlBase.PurviewAuthentication();
		}
		/// <summary>
		/// Each row of the procedure's first table becomes one C1Command whose text is the row's
		/// name column and whose UserData is the row itself. An empty result gives null rather than
		/// an empty list.
		/// </summary>
		private ArrayList GenDriveFeeCmd()
		{
			PrjModule projModule=ItemForm.m_PrjModule;
			try
			{
				ArrayList cmds=new ArrayList();
				DataSet theSet=projModule.ExecuteDataset(CommandType.StoredProcedure,"dbo.GS_GetSBDriveFee_select");
				int count=theSet.Tables[0].Rows.Count;
					foreach(DataRow drow in theSet.Tables[0].Rows)
					{
						C1Command commandItem=new C1Command();
						commandItem.Text=drow[ZalbeRex.SBDriveFee.PrjSBDriveFeeCols.colSBName].ToString();
						commandItem.UserData=drow;
						cmds.Add(commandItem);

					}
				
				if(cmds.Count>0)
					return cmds;
				return null;
			}
			catch(System.Exception err)
			{
				ExceptionFinction.HandleOtherExption(err,this);
				return null;
			}
		}


		/// <summary>
		/// Always answers with the machine-fix sheet, whichever tab is selected, so every caller
		/// that routes by page type takes its machine-fix branch.
		/// </summary>
		private PageControlBase getCurPage()
		{
			return machineFix;
		}
			
		

		#endregion


		#region user event deal 
		//===========================画面自己的事件========================
		private void tblStepGys_SelectionChanged(object sender, System.EventArgs e)
		{
			ChangeCando();
		}
		//Command_DownUp
		
		private void Command_Down_Click(object sender, C1.Win.C1Command.ClickEventArgs e)
		{
			
			
			// The test uses the state from before the toggle. For example, the first click finds
			// isDown false, collapses the panel to 0, flips isDown to true and shows the up arrow.
			// The next click restores a height of 200 rather than the designer's 152.
			if (isDown)
				this.panel1.Height=200;
			else
				this.panel1.Height=0;
			isDown=!isDown;
			Image image=isDown?UIResource.ImageList.Images[UIResourceIndex.uparrow]:UIResource.ImageList.Images[UIResourceIndex.downarrow];
			Command_DownUp.Image=image;
		}
		private void comboBox1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			
			try
			{
				
				// The selected PriceType's Type and a fixed second value form the search
				// parameters for reloading the price grid. Any exception leaves the grid
				// unchanged.
				object priceType =((PriceType) this.comboBox1.SelectedItem).Type;
				object superPrice= "@@unkonown!!";

				object[] searchparam=new object[]{priceType,superPrice};
				this.listPrice.m_GridPrice.UpdateData(true,searchparam,null);
			}
			catch(System.Exception )
			{
				return;
			}
		}

		private void tblStepGys_SelectionChanging(object sender, System.EventArgs e)
		{
		}
		/// <summary>
		/// Maps the current sheet to its data-access object by runtime type and returns null for
		/// any other control.
		/// </summary>
		private ZalbeRex.PrjStepGys.BasePrjStepGys getCurrentDataAccess()
		{
			PageControlBase pageControlBase=getCurPage();
			if(pageControlBase is FoundationContro)
				return ItemForm.m_PrjModule.m_PrjStepFundation;
			else if(pageControlBase is MachineFixControl)
				return ItemForm.m_PrjModule.m_PrjStepMachineFix;
			else if(pageControlBase is EnvProtectEng)
				return ItemForm.m_PrjModule.m_PrjStepProtectEng;
			else if(pageControlBase is SteelFixControl)
				return ItemForm.m_PrjModule.m_PrjStepStellFix;
			else if(pageControlBase is TempFeeControl)
				return ItemForm.m_PrjModule.m_PrjStepTempFee;
			else 
				return null;

		}
		/// <summary>
		/// Applies the given price row to whichever sheet's data object matches the current page.
		/// Because getCurPage returns machineFix, the call normally goes to
		/// m_PrjStepMachineFix.PriceSelect.
		/// </summary>
		private void listPrice_OnRowDoubleClicked(Row row, int colFixed)
		{
			PageControlBase pageControlBase=getCurPage();
			if(pageControlBase is FoundationContro)
				ItemForm.m_PrjModule.m_PrjStepFundation.PriceSelect(row,colFixed);
			if(pageControlBase is MachineFixControl)
				ItemForm.m_PrjModule.m_PrjStepMachineFix.PriceSelect(row,colFixed);
			if(pageControlBase is OtherFeeControl)
				ItemForm.m_PrjModule.m_PrjStepProtectEng.PriceSelect(row,colFixed);
			if(pageControlBase is SteelFixControl)
				ItemForm.m_PrjModule.m_PrjStepStellFix.PriceSelect(row,colFixed);
			if(pageControlBase is TempFeeControl)
				ItemForm.m_PrjModule.m_PrjStepTempFee.PriceSelect(row,colFixed);
		}

		/// <summary>
		/// Reuses the double-click path with the grid's current row, but only when the grid reports
		/// a valid selection.
		/// </summary>
		private void Command_Suita_Click(object sender, System.EventArgs e)
		{
			if(!listPrice.m_GridPrice.IsSelectionValid())
				return;
			listPrice_OnRowDoubleClicked(listPrice.m_GridPrice.Rows[listPrice.m_GridPrice.Row], listPrice.m_GridPrice.ColFixed);
		}

		protected override void FuncCalcluteAll()
		{
			// Missing sheets are created on the spot and kept in their fields, so recalculation
			// works even if LoadInitial has not run. A sheet created here is never placed on the
			// form.
			PageControlBase[] pages=new PageControlBase[]{ 
															 this.EnvFee=this.EnvFee!=null?this.EnvFee:new EnvProtectEng(),
															this.foudation=this.foudation!=null?this.foudation:new FoundationContro(),
															 this.machineFix=this.machineFix!=null?this.machineFix:new MachineFixControl(),
															 this.SteelFix=this.SteelFix!=null?this.SteelFix:new SteelFixControl(),
															 this.TempFee=this.TempFee!=null?this.TempFee:new TempFeeControl()
														 };
			EnvFee.ItemForm=ItemForm;
			this.foudation.ItemForm=ItemForm;
			this.machineFix.ItemForm=ItemForm;
			this.SteelFix.ItemForm=ItemForm;
			this.TempFee.ItemForm=ItemForm;
			// Every sheet in pages is recalculated in array order, whatever tabs tblStepGys holds.
			for(int i=0; i<pages.Length; i++)
				pages[i].CalcluteAll();
		}
		#endregion

		private void txtFilter_TextChanged(object sender, System.EventArgs e)
		{
			// Every % in the template is replaced once by the escaped text wrapped in wildcards.
			// For example, "ab" gives PriceCode like '%ab%' or Name like '%ab%'. An empty box
			// gives like '%%', which matches all rows with a non-null value in either column.
			string tmpFilter=" PriceCode like '%' or Name like '%'";
			ItemForm.m_PrjModule.m_PrjLstPrice.TheDataTable.DefaultView.RowFilter = tmpFilter.Replace("%","%"+EscapeLikeValue(txtFilter.Text)+"%");
		}

		/// <summary>
		/// Escapes text for a DataView LIKE pattern. The wildcards * and % and the brackets are
		/// wrapped in brackets so they match literally, and single quotes are doubled so they close
		/// no string. For example, a%b'c becomes a[%]b''c.
		/// </summary>
		private static string EscapeLikeValue(string value)
		{
			System.Text.StringBuilder builder=new System.Text.StringBuilder();
			foreach(char c in value)
			{
				if(c=='*' || c=='%' || c=='[' || c==']')
					builder.Append('[').Append(c).Append(']');
				else if(c=='\'')
					builder.Append("''");
				else
					builder.Append(c);
			}
			return builder.ToString();
		}

        /// <summary>
        /// Along with the base editing state, re-enables pricing and real-time calculation.
        /// </summary>
        protected override void EnableAllowEdit()
        {
            base.EnableAllowEdit();
            Command_Suita.Enabled = true;
            checkBoxRealTime.Enabled = true;
        }

        /// <summary>
        /// Along with the base editing state, blocks pricing and real-time calculation so the sheet
        /// cannot be changed from this panel.
        /// </summary>
        protected override void DisableAllowEdit()
        {
            base.DisableAllowEdit();
            Command_Suita.Enabled = false;
            checkBoxRealTime.Enabled = false;
        }

    }
}
