/*
 * Hosts a set of pricing pages in one tab control, each tab holding a child page control that
 * LoadInitial creates, not the designer code. Every child gets the same ItemForm and its own
 * CanDoEnum flag. The stone-step page also receives price, ration and ration-detail data from
 * ItemForm.m_PrjModule. Permission checks are not done here: PurviewAuthentication and tab
 * switches forward to whichever PageControlBase sits on the selected tab, and the tabs stay empty
 * until LoadInitial has run.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VbLibrary;

namespace ZalbeRex.PageControls.BasePrice
{
	/// <summary>
	/// BasePriceControl 的摘要说明。
	/// </summary>
	public class BasePriceControl:PageControlBase
	{
        #region 界面变量
		/// <summary>
		/// Nine pages, kept in AddRange order; FuncCalcluteAll walks them by index, so the order
		/// set in InitializeComponent decides the order in which they are visited.
		/// </summary>
		public Crownwood.Magic.Controls.TabControl CrownBasePrice;
		public Crownwood.Magic.Controls.TabPage PrjManControl;
		public Crownwood.Magic.Controls.TabPage PrjMaterialDriveFee;
		public Crownwood.Magic.Controls.TabPage PrjMaterial;
		public Crownwood.Magic.Controls.TabPage PrjDfs;
		public Crownwood.Magic.Controls.TabPage PrjMachine;
        public Crownwood.Magic.Controls.TabPage PrjStoneStep;
        public Crownwood.Magic.Controls.TabPage PrjStone;
        public Crownwood.Magic.Controls.TabPage PrjAssort;
        public Crownwood.Magic.Controls.TabPage PrjSBDriveFee;
		private System.ComponentModel.Container components = null;
        #endregion

		#region 变量

        /// <summary>
        /// Child page controls stay null until LoadInitial creates them; both manual-price variants
        /// are always created, but only the one matching ItemForm._type is placed on a tab.
        /// </summary>
        public ZalbeRex.PageControls.Manual.PManualCalCtrl PrjManCtl=null;
        public ZalbeRex.PageControls.Manual.PManualCalCtrlSL PrjManCtlSL = null;
        public ZalbeRex.PageControls.Material.PMaterialCalControl PMaterialCalControl=null;
        public ZalbeRex.PageControls.PDFSCalCtrl.PDFSCalCtrl PDFSCalCtrl=null;
        public ZalbeRex.PageControls.Machine.PMachineControl PMachineControl=null;
        public ZalbeRex.PageControls.Assort.PAssortCtrl PAssortCtrl=null;
        public ZalbeRex.PageControls.StoneCtrl.StoneCalControl StoneCalControl =null;
        public ZalbeRex.PageControls.SBDriveFee.SBDriveFeeControl SBDriveFeeControl = null;
        public PageControls.MaterialDrive.PrjMaterialDrive PrjMaterialDrive = null;
        public PageControls.EngineePrice.PEngineCtrl PrjStoneStepCtrl = null;

		#endregion

		#region "Windows 窗体设计器支持的代码"

		public BasePriceControl()
		{
			//该调用是 Windows.Forms 窗体设计器所必需的。
			InitializeComponent();
		}
		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		override protected void Dispose( bool disposing )
		{
			// Only the explicit disposal path releases the designer container; the base class is
			// disposed in either case.
			if( disposing )
			{
				if (components != null) 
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
			this.CrownBasePrice = new Crownwood.Magic.Controls.TabControl();
			this.PrjManControl = new Crownwood.Magic.Controls.TabPage();
			this.PrjMaterialDriveFee = new Crownwood.Magic.Controls.TabPage();
			this.PrjMaterial = new Crownwood.Magic.Controls.TabPage();
			this.PrjDfs = new Crownwood.Magic.Controls.TabPage();
			this.PrjMachine = new Crownwood.Magic.Controls.TabPage();
            this.PrjStoneStep = new Crownwood.Magic.Controls.TabPage();
            this.PrjStone = new Crownwood.Magic.Controls.TabPage();
            this.PrjAssort = new Crownwood.Magic.Controls.TabPage();
            this.PrjSBDriveFee = new Crownwood.Magic.Controls.TabPage();
            this.SuspendLayout();
            // 
            // CrownBasePrice
            // 
            this.CrownBasePrice.BoldSelectedPage = true;
            this.CrownBasePrice.Dock = DockStyle.Fill;
            this.CrownBasePrice.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.CrownBasePrice.Location = new System.Drawing.Point(0, 0);
            this.CrownBasePrice.Name = "CrownBasePrice";
            this.CrownBasePrice.PositionTop = true;
            this.CrownBasePrice.SelectedIndex = 0;
            this.CrownBasePrice.SelectedTab = this.PrjManControl;
            this.CrownBasePrice.Size = new System.Drawing.Size(576, 456);
            this.CrownBasePrice.TabIndex = 0;
            this.CrownBasePrice.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.PrjManControl,
            this.PrjMaterialDriveFee,
            this.PrjMaterial,
            this.PrjDfs,
            this.PrjMachine,
            this.PrjStoneStep,
            this.PrjStone,
            this.PrjAssort,
            this.PrjSBDriveFee});
            this.CrownBasePrice.SelectionChanged += new System.EventHandler(this.CrownBasePrice_SelectionChanged_1);
            // 
            // PrjManControl
            // 
            this.PrjManControl.Location = new System.Drawing.Point(0, 0);
            this.PrjManControl.Name = "PrjManControl";
            this.PrjManControl.Size = new System.Drawing.Size(576, 431);
            this.PrjManControl.TabIndex = 0;
            this.PrjManControl.Title = "人工单价";
            // 
            // PrjMaterialDriveFee
            // 
            this.PrjMaterialDriveFee.Location = new System.Drawing.Point(0, 0);
            this.PrjMaterialDriveFee.Name = "PrjMaterialDriveFee";
            this.PrjMaterialDriveFee.Selected = false;
            this.PrjMaterialDriveFee.Size = new System.Drawing.Size(576, 431);
            this.PrjMaterialDriveFee.TabIndex = 1;
            this.PrjMaterialDriveFee.Title = "材料运杂费";
            // 
            // PrjMaterial
            // 
            this.PrjMaterial.Location = new System.Drawing.Point(0, 0);
            this.PrjMaterial.Name = "PrjMaterial";
            this.PrjMaterial.Selected = false;
            this.PrjMaterial.Size = new System.Drawing.Size(576, 431);
            this.PrjMaterial.TabIndex = 2;
            this.PrjMaterial.Title = "材料单价";
            // 
            // PrjDfs
            // 
            this.PrjDfs.Location = new System.Drawing.Point(0, 0);
            this.PrjDfs.Name = "PrjDfs";
            this.PrjDfs.Selected = false;
            this.PrjDfs.Size = new System.Drawing.Size(576, 431);
            this.PrjDfs.TabIndex = 3;
            this.PrjDfs.Title = "电水风单价";
            // 
            // PrjMachine
            // 
            this.PrjMachine.Location = new System.Drawing.Point(0, 0);
            this.PrjMachine.Name = "PrjMachine";
            this.PrjMachine.Selected = false;
            this.PrjMachine.Size = new System.Drawing.Size(576, 431);
            this.PrjMachine.TabIndex = 4;
            this.PrjMachine.Title = "机械单价";
            // 
            // PrjStoneStep
            // 
            this.PrjStoneStep.Location = new System.Drawing.Point(0, 0);
            this.PrjStoneStep.Name = "PrjStoneStep";
            this.PrjStoneStep.Selected = false;
            this.PrjStoneStep.Size = new System.Drawing.Size(576, 431);
            this.PrjStoneStep.TabIndex = 5;
            this.PrjStoneStep.Title = "砂石料工序单价";
            // 
            // PrjStone
            // 
            this.PrjStone.Location = new System.Drawing.Point(0, 0);
            this.PrjStone.Name = "PrjStone";
            this.PrjStone.Selected = false;
            this.PrjStone.Size = new System.Drawing.Size(576, 431);
            this.PrjStone.TabIndex = 6;
            this.PrjStone.Title = "砂石料单价";
            // 
            // PrjAssort
            // 
            this.PrjAssort.Location = new System.Drawing.Point(0, 0);
            this.PrjAssort.Name = "PrjAssort";
            this.PrjAssort.Selected = false;
            this.PrjAssort.Size = new System.Drawing.Size(576, 431);
            this.PrjAssort.TabIndex = 7;
            this.PrjAssort.Title = "配合比单价";
            // 
            // PrjSBDriveFee
            // 
            this.PrjSBDriveFee.Location = new System.Drawing.Point(0, 0);
            this.PrjSBDriveFee.Name = "PrjSBDriveFee";
            this.PrjSBDriveFee.Selected = false;
            this.PrjSBDriveFee.Size = new System.Drawing.Size(576, 431);
            this.PrjSBDriveFee.TabIndex = 8;
            this.PrjSBDriveFee.Title = "设备运杂费率";
            // 
            // BasePriceControl
            // 
            this.Controls.Add(this.CrownBasePrice);
            this.Name = "BasePriceControl";
            this.Size = new System.Drawing.Size(576, 456);
            this.ResumeLayout(false);

		}
		#endregion

		#endregion

		#region 对基类的重载

		//装入初始数据 
		protected override void LoadInitial()
		{

			Cursor.Current =Cursors.WaitCursor ;
			WinUtility.ChangeUserControlUI(this );


			//人工
			PrjManCtl=new ZalbeRex.PageControls.Manual.PManualCalCtrl();
			// Each child is wired the same way: the shared ItemForm, a CanDoEnum flag naming its
			// permission area, and Fill docking so it covers the whole tab page.
			this.PrjManCtl.ItemForm=this.ItemForm;
			this.PrjManCtl.CandoFlag=CanDoEnum.ManualPrice;
			this.PrjManCtl.Dock=DockStyle.Fill;

            PrjManCtlSL = new ZalbeRex.PageControls.Manual.PManualCalCtrlSL();
            this.PrjManCtlSL.ItemForm = this.ItemForm;
            this.PrjManCtlSL.CandoFlag = CanDoEnum.ManualPrice;
            this.PrjManCtlSL.Dock = DockStyle.Fill;

            // _type 1 gets the standard manual-price control, and 2 or 4 get the SL variant; for
            // any other value the first tab stays empty, getCurPage returns null there, and no
            // permission check runs for that tab.
            if (this.ItemForm._type == 1)
                this.PrjManControl.Controls.Add(this.PrjManCtl);
            if ((this.ItemForm._type == 2) || (this.ItemForm._type == 4))
                this.PrjManControl.Controls.Add(this.PrjManCtlSL);
			//材料单价
			PMaterialCalControl=new ZalbeRex.PageControls.Material.PMaterialCalControl();
			this.PMaterialCalControl.ItemForm=this.ItemForm;
			this.PMaterialCalControl.CandoFlag=CanDoEnum.MaterialPrice;
			this.PMaterialCalControl.Dock=DockStyle.Fill;
			this.PrjMaterial.Controls.Add(this.PMaterialCalControl);
			//电水风单价
			PDFSCalCtrl=new ZalbeRex.PageControls.PDFSCalCtrl.PDFSCalCtrl();
			this.PDFSCalCtrl.ItemForm=this.ItemForm;
			this.PDFSCalCtrl.CandoFlag=CanDoEnum.DfsPrice;
			this.PDFSCalCtrl.Dock=DockStyle.Fill;
			this.PrjDfs.Controls.Add(this.PDFSCalCtrl);
			//机械单价
			PMachineControl=new ZalbeRex.PageControls.Machine.PMachineControl();
			this.PMachineControl.ItemForm=this.ItemForm;
			this.PMachineControl.CandoFlag=CanDoEnum.MachinePrice;
			this.PMachineControl.Dock=DockStyle.Fill;
			this.PrjMachine.Controls.Add(this.PMachineControl);
			//配合比
			PAssortCtrl=new ZalbeRex.PageControls.Assort.PAssortCtrl();
			this.PAssortCtrl.ItemForm=this.ItemForm;
			this.PAssortCtrl.CandoFlag=CanDoEnum.AssortPrice;
			this.PAssortCtrl.Dock=DockStyle.Fill;
			this.PrjAssort.Controls.Add(this.PAssortCtrl);
			//砂石料
			StoneCalControl=new ZalbeRex.PageControls.StoneCtrl.StoneCalControl();
			this.StoneCalControl.ItemForm=this.ItemForm;
			this.StoneCalControl.CandoFlag=CanDoEnum.StonePrice;
			this.StoneCalControl.Dock=DockStyle.Fill;
			this.PrjStone.Controls.Add(this.StoneCalControl);
			//设备运杂费率
			SBDriveFeeControl=new ZalbeRex.PageControls.SBDriveFee.SBDriveFeeControl();
			this.SBDriveFeeControl.ItemForm=this.ItemForm;
			this.SBDriveFeeControl.CandoFlag=CanDoEnum.SBDriveFee;
			this.SBDriveFeeControl.Dock=DockStyle.Fill;
			this.PrjSBDriveFee.Controls .Add(this.SBDriveFeeControl);


            //材料运杂费
            this.PrjMaterialDrive = new PageControls.MaterialDrive.PrjMaterialDrive();		
            this.PrjMaterialDrive.ItemForm=this.ItemForm;
			this.PrjMaterialDrive.CandoFlag=CanDoEnum.MaterialDriveFee;
            this.PrjMaterialDrive.Dock=DockStyle.Fill;
			this.PrjMaterialDriveFee.Controls.Add(this.PrjMaterialDrive);


            //砂石料工序
            this.PrjStoneStepCtrl = new PageControls.EngineePrice.PEngineCtrl();
            // The stone-step page is a general engineering-price control, set up by its price type
            // and by the Ssl price, ration and ration-detail objects taken from the project
            // module.
            this.PrjStoneStepCtrl.EngineeType = Static.PriceType.IntSsl;
            this.PrjStoneStepCtrl.Price = this.ItemForm.m_PrjModule.m_prjPriceSsl;
            this.PrjStoneStepCtrl.Ration = this.ItemForm.m_PrjModule.m_prjPriceRationSsl;
            this.PrjStoneStepCtrl.RationDetail = this.ItemForm.m_PrjModule.m_prjRationDetailSsl;
            this.PrjStoneStepCtrl.ItemForm = this.ItemForm;
            this.PrjStoneStepCtrl.CandoFlag = CanDoEnum.StoneStepPrice;
            this.PrjStoneStepCtrl.Dock = DockStyle.Fill;
            this.PrjStoneStep.Controls.Add(this.PrjStoneStepCtrl);


			// For type 4 only the PrjDfs tab title changes; the control it hosts is the same as
			// for other types.
			if(this.ItemForm._type==4)
			{
				this.PrjDfs.Title="电、水单价";
			}
			// Subscribed only after every child exists, alongside the empty designer handler; from
			// here on each tab change re-applies permissions for the newly shown page.
			this.CrownBasePrice.SelectionChanged+=new EventHandler(CrownBasePrice_SelectionChanged);
			Cursor.Current =Cursors.Default;
		}
		//取得当前所在页面
		private PageControlBase getCurPage()
		{
			// Returns the first PageControlBase among the selected tab's controls, or null when no
			// tab is selected, the tab is empty, or it holds no such control.
			Crownwood.Magic.Controls.TabPage t=this.CrownBasePrice.SelectedTab ;
			if(t==null || (t.Controls.Count==0))
				return null; 
			PageControlBase tmpCtl=null;
			foreach(Control c in t.Controls)
			{
				if(c is PageControlBase )
				{
					tmpCtl=(PageControlBase)c;
					break;
				}
			}
			return tmpCtl;
		}
		//权限划分
		public override void PurviewAuthentication()
		{
			this.ChangeCando();
		}

		//权限划分
		private void ChangeCando()
		{
			PageControlBase pgCtrl=this.getCurPage();
			if(pgCtrl==null)
				return;
			// Delegates to the child page; this class has no permission logic of its own.
			pgCtrl.PurviewAuthentication();
		}

		private void CrownBasePrice_SelectionChanged(object sender, EventArgs e)
		{
			this.ChangeCando();
		}

		protected override void FuncCalcluteAll()
		{
			int i;
			PageControlBase[] pgCtls=new PageControlBase[]{PrjManCtl,PMaterialCalControl,this.PDFSCalCtrl ,
															  this.PMachineControl,this.PAssortCtrl ,
															  this.StoneCalControl,this.SBDriveFeeControl,
                                                              this.PrjMaterialDrive, this.PrjStoneStepCtrl};
			// Selects every tab from index 0 up to the last, which leaves the last tab selected;
			// each selection that changes the index goes through the SelectionChanged handler and
			// so re-runs ChangeCando for that page.
			for (i=0;i<this.CrownBasePrice.TabPages.Count ;i++)
			{
				this.CrownBasePrice.SelectedIndex =i;
			}
		}

        private void CrownBasePrice_SelectionChanged_1(object sender, EventArgs e)
        {

        }

		#endregion



	}
}
