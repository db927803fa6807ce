/*
 * Hosts the ration-book maintenance pages: nine tabs, each filled with one page control that keeps
 * a reference back to this form. The constructor builds the tabs, stores the module and then
 * creates the pages, so the module and the shared command holder exist when the pages are
 * attached. Pages reach the module, the command holder and the grid settings through the public
 * fields here. Disposing the form also closes the module's connection.
 */
using System.Drawing;
using System.Windows.Forms;
using ZalbeRex.Foundation;

namespace ZalbeRex.Foundation
{
	/// <summary>
	/// FormItemFoundation 的摘要说明。
	/// </summary>
	public class FormItemFoundation : BaseForm
	{
		/// <summary>
		/// Nine tabs in the order added in InitializeComponent. SelectedIndex 8 is the
		/// partial-estimate tab, so it is the one shown first.
		/// </summary>
		public Crownwood.Magic.Controls.TabControl tabControlFoundation;
		private Crownwood.Magic.Controls.TabPage tabPageManual;
		/// <summary>
		/// Not assigned in this file; it stays null unless set from outside.
		/// </summary>
		public UI.Setting.GridSetting m_PrjGridSetting = null;
		/// <summary>
		/// StepGsControl passes this to InitialBaseGrid. It is null until assigned.
		/// </summary>
		public UI.Setting.GridTreeSetting m_PrjTreeSetting = null;
		/// <summary>
		/// Shared by the pages. StepGsControl builds its toolbar commands from it through
		/// UI.UIElement.
		/// </summary>
		public C1.Win.C1Command.C1CommandHolder c1CmdHolderItem;
		private System.ComponentModel.Container components = null;
		public PrjModuleFoundation m_PrjModuleFoundation;
		/// <summary>
		/// The page fields stay null until LoadPages fills them during construction.
		/// </summary>
		public ZalbeRex.Foundation.PageControls.Manual.PManualCalCtrl FoundationManual = null;
		public ZalbeRex.Foundation.PageControls.Material.FPMaterialCalControl FoundationMaterial = null;
        public ZalbeRex.Foundation.PageControls.Machine.PMachineControl FoundationMachine = null;
		public ZalbeRex.Foundation.PageControls.others.OthersControl Foundationother = null;
        public ZalbeRex.Foundation.PageControls.FoundationControl.PFoundationControl FoundationControl = null;
        public ZalbeRex.Foundation.PageControls.FoundationControl.PRationChange FoundationChangeControl = null;
        public ZalbeRex.Foundation.PageControls.Assort.PAssortControl FoundationAssortControl = null;
        public ZalbeRex.Foundation.PageControls.FetchFee.PFetchFeeControl FoundationFetchFeeControl = null;
        public ZalbeRex.Foundation.PageControls.StepGs.StepGsControl FoundationStepGsControl = null;
		private Crownwood.Magic.Controls.TabPage tabPageMaterial;
		private Crownwood.Magic.Controls.TabPage tabPageMachine;
		private Crownwood.Magic.Controls.TabPage tabPagesemi;
		private Crownwood.Magic.Controls.TabPage tabPageFoundation;
        private Crownwood.Magic.Controls.TabPage tabPageRationChange;
        private Crownwood.Magic.Controls.TabPage tabPageAssort;
        private Crownwood.Magic.Controls.TabPage tabPagefetchFee;
        private Crownwood.Magic.Controls.TabPage tabPageStepGs;
		
		/// <summary>
		/// theModule must not be null, because Dispose reads its FConnection without a check.
		/// </summary>
		public FormItemFoundation(PrjModuleFoundation theModule)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			// Stored before LoadPages so the module is already set when the pages are created and
			// linked to this form.
			this.m_PrjModuleFoundation = theModule;
            // Runs after InitializeComponent, because each page is added to a tab that must
            // already exist.
            LoadPages();
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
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
			// Closes the module's connection after the base form is disposed. This ties the
			// lifetime of the module passed to the constructor to this form.
			this.m_PrjModuleFoundation.FConnection.Close();
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormItemFoundation));
            this.c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();
            this.tabPageManual = new Crownwood.Magic.Controls.TabPage();
            this.tabControlFoundation = new Crownwood.Magic.Controls.TabControl();
            this.tabPageAssort = new Crownwood.Magic.Controls.TabPage();
            this.tabPageMaterial = new Crownwood.Magic.Controls.TabPage();
            this.tabPageMachine = new Crownwood.Magic.Controls.TabPage();
            this.tabPagesemi = new Crownwood.Magic.Controls.TabPage();
            this.tabPageFoundation = new Crownwood.Magic.Controls.TabPage();
            this.tabPageRationChange = new Crownwood.Magic.Controls.TabPage();
            this.tabPagefetchFee = new Crownwood.Magic.Controls.TabPage();
            this.tabPageStepGs = new Crownwood.Magic.Controls.TabPage();
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).BeginInit();
            this.SuspendLayout();
            // 
            // c1CmdHolderItem
            // 
            this.c1CmdHolderItem.Owner = this;
            this.c1CmdHolderItem.SmoothImages = false;
            // 
            // tabPageManual
            // 
            this.tabPageManual.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.tabPageManual.Location = new System.Drawing.Point(0, 0);
            this.tabPageManual.Name = "tabPageManual";
            this.tabPageManual.Selected = false;
            this.tabPageManual.Size = new System.Drawing.Size(888, 405);
            this.tabPageManual.TabIndex = 0;
            this.tabPageManual.Title = "人工";
            // 
            // tabControlFoundation
            // 
            this.tabControlFoundation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlFoundation.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tabControlFoundation.Location = new System.Drawing.Point(0, 0);
            this.tabControlFoundation.Name = "tabControlFoundation";
            this.tabControlFoundation.PositionTop = true;
            this.tabControlFoundation.SelectedIndex = 8;
            this.tabControlFoundation.SelectedTab = this.tabPageStepGs;
            this.tabControlFoundation.Size = new System.Drawing.Size(888, 430);
            this.tabControlFoundation.TabIndex = 0;
            this.tabControlFoundation.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.tabPageManual,
            this.tabPageMaterial,
            this.tabPageMachine,
            this.tabPagesemi,
            this.tabPageFoundation,
            this.tabPageRationChange,
            this.tabPageAssort,
            this.tabPagefetchFee,
            this.tabPageStepGs});
            // 
            // tabPageAssort
            // 
            this.tabPageAssort.Location = new System.Drawing.Point(0, 0);
            this.tabPageAssort.Name = "tabPageAssort";
            this.tabPageAssort.Selected = false;
            this.tabPageAssort.Size = new System.Drawing.Size(888, 405);
            this.tabPageAssort.TabIndex = 6;
            this.tabPageAssort.Title = "配合比";
            // 
            // tabPageMaterial
            // 
            this.tabPageMaterial.Location = new System.Drawing.Point(0, 0);
            this.tabPageMaterial.Name = "tabPageMaterial";
            this.tabPageMaterial.Selected = false;
            this.tabPageMaterial.Size = new System.Drawing.Size(888, 405);
            this.tabPageMaterial.TabIndex = 1;
            this.tabPageMaterial.Title = "材料";
            // 
            // tabPageMachine
            // 
            this.tabPageMachine.Location = new System.Drawing.Point(0, 0);
            this.tabPageMachine.Name = "tabPageMachine";
            this.tabPageMachine.Selected = false;
            this.tabPageMachine.Size = new System.Drawing.Size(888, 405);
            this.tabPageMachine.TabIndex = 2;
            this.tabPageMachine.Title = "机械";
            // 
            // tabPagesemi
            // 
            this.tabPagesemi.Location = new System.Drawing.Point(0, 0);
            this.tabPagesemi.Name = "tabPagesemi";
            this.tabPagesemi.Selected = false;
            this.tabPagesemi.Size = new System.Drawing.Size(888, 405);
            this.tabPagesemi.TabIndex = 3;
            this.tabPagesemi.Title = "其他项";
            // 
            // tabPageFoundation
            // 
            this.tabPageFoundation.Location = new System.Drawing.Point(0, 0);
            this.tabPageFoundation.Name = "tabPageFoundation";
            this.tabPageFoundation.Selected = false;
            this.tabPageFoundation.Size = new System.Drawing.Size(888, 405);
            this.tabPageFoundation.TabIndex = 4;
            this.tabPageFoundation.Title = "定额维护";
            // 
            // tabPageRationChange
            // 
            this.tabPageRationChange.Location = new System.Drawing.Point(0, 0);
            this.tabPageRationChange.Name = "tabPageRationChange";
            this.tabPageRationChange.Selected = false;
            this.tabPageRationChange.Size = new System.Drawing.Size(888, 405);
            this.tabPageRationChange.TabIndex = 5;
            this.tabPageRationChange.Title = "定额调整";
            // 
            // tabPagefetchFee
            // 
            this.tabPagefetchFee.Location = new System.Drawing.Point(0, 0);
            this.tabPagefetchFee.Name = "tabPagefetchFee";
            this.tabPagefetchFee.Selected = false;
            this.tabPagefetchFee.Size = new System.Drawing.Size(888, 405);
            this.tabPagefetchFee.TabIndex = 7;
            this.tabPagefetchFee.Title = "取费管理";
            // 
            // tabPageStepGs
            // 
            this.tabPageStepGs.Location = new System.Drawing.Point(0, 0);
            this.tabPageStepGs.Name = "tabPageStepGs";
            this.tabPageStepGs.Size = new System.Drawing.Size(888, 405);
            this.tabPageStepGs.TabIndex = 8;
            this.tabPageStepGs.Title = "分部概算";
            // 
            // FormItemFoundation
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(888, 430);
            this.Controls.Add(this.tabControlFoundation);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormItemFoundation";
            this.Text = "FormItemFoundation";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            ((System.ComponentModel.ISupportInitialize)(this.c1CmdHolderItem)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion		

		/// <summary>
		/// Creates one control per tab, docks it to fill the tab and gives it a reference back to
		/// this form. A new page here also needs its tab created and added in InitializeComponent.
		/// </summary>
		private void LoadPages()
		{
            // Wait cursor while the nine page controls are created; it is reset at the end.
            Cursor.Current = Cursors.WaitCursor;
            FoundationManual = new ZalbeRex.Foundation.PageControls.Manual.PManualCalCtrl();
            FoundationManual.Dock = System.Windows.Forms.DockStyle.Fill;
            // Each page gets this form before it joins its tab, in the same order as the StepGs
            // page below.
            this.FoundationManual.ItemFormFoundation = this;
			this.tabPageManual.Controls.Add(FoundationManual);
			
			FoundationMaterial = new ZalbeRex.Foundation.PageControls.Material.FPMaterialCalControl();
            FoundationMaterial.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FoundationMaterial.ItemFormFoundation = this;
			this.tabPageMaterial.Controls.Add(FoundationMaterial);
			
            FoundationMachine = new ZalbeRex.Foundation.PageControls.Machine.PMachineControl();
            FoundationMachine.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FoundationMachine.ItemFormFoundation = this;
            this.tabPageMachine.Controls.Add(FoundationMachine);
			
			Foundationother = new ZalbeRex.Foundation.PageControls.others.OthersControl();
			Foundationother.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Foundationother.ItemFormFoundation = this;
			this.tabPagesemi.Controls.Add(Foundationother);

            FoundationControl = new ZalbeRex.Foundation.PageControls.FoundationControl.PFoundationControl();
            FoundationControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FoundationControl.ItemFormFoundation = this;
            this.tabPageFoundation.Controls.Add(FoundationControl);

            FoundationChangeControl = new ZalbeRex.Foundation.PageControls.FoundationControl.PRationChange();
            FoundationChangeControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FoundationChangeControl.ItemFormFoundation = this;
            this.tabPageRationChange.Controls.Add(FoundationChangeControl);
            
            FoundationAssortControl = new ZalbeRex.Foundation.PageControls.Assort.PAssortControl();
            FoundationAssortControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FoundationAssortControl.ItemFormFoundation = this;
            this.tabPageAssort.Controls.Add(FoundationAssortControl);

            FoundationFetchFeeControl = new ZalbeRex.Foundation.PageControls.FetchFee.PFetchFeeControl();
            FoundationFetchFeeControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FoundationFetchFeeControl.ItemFormFoundation = this;
            this.tabPagefetchFee.Controls.Add(FoundationFetchFeeControl);

            FoundationStepGsControl = new ZalbeRex.Foundation.PageControls.StepGs.StepGsControl();
            FoundationStepGsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            // Set before the control joins its tab. StepGsControl reads the tree setting, the
            // module and the command holder through this reference.
            this.FoundationStepGsControl.ItemFormFoundation = this;
            this.tabPageStepGs.Controls.Add(FoundationStepGsControl);            

            Cursor.Current = Cursors.Default;
		}

        private void getUIElement()
        {
            UI.UIElement uiElement = new UI.UIElement(this.c1CmdHolderItem);
        }
	}
}
