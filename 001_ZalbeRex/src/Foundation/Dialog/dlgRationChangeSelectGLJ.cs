/*
 * Lets the user build an adjustment-detail text by picking rows from four grids (labour, material,
 * machine, machine group) and hands the result back through _str. Setting TheModule binds each
 * grid to its data-access object, loads its rows and attaches the double-click and filter
 * handlers. A double-click copies the current row's ColFixed cell into txtOut, and the "#" button
 * prepares txtOut so a machine pick is appended instead of replacing it. OK stores the trimmed
 * output before closing, and Cancel clears it.
 */
namespace ZalbeRex.Foundation.Dialog
{
	using System;
	using System.Drawing;
	using System.Text;
	using System.Windows.Forms;
	
	public class dlgRationChangeSelectGLJ :  BaseForm
	{
		private Crownwood.Magic.Controls.TabControl tblC;
		public BaseGrid m_Grid_ChangeManual ;
		private Crownwood.Magic.Controls.TabPage tabPage1;
		private Crownwood.Magic.Controls.TabPage tabPage2;
		private Crownwood.Magic.Controls.TabPage tabPage3;
		public BaseGrid m_Grid_ChangeMaterial;
		public BaseGrid m_Grid_ChangeMachine;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtFilter;
		private System.Windows.Forms.TextBox txtOut;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button btnChange;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private Crownwood.Magic.Controls.TabPage tabPage4;
		public BaseGrid m_Grid_ChangeMachineSort ;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label3;

		private System.ComponentModel.Container components = null;

		private PrjRationChangeAddManual accManual = new PrjRationChangeAddManual();
		private PrjRationChangeAddMachine accMachine = new PrjRationChangeAddMachine();
		private PrjRationChangeAddmaterial accMaterial = new PrjRationChangeAddmaterial();
		private PrjRationChangeAddMachineSort accMachineSort = new PrjRationChangeAddMachineSort();
		/// <summary>
		/// Result read by the caller once the dialog closes; Cancel leaves it empty.
		/// </summary>
		public string _str="";
        public C1.Win.C1Command.C1CommandHolder c1CmdHolderItem = new C1.Win.C1Command.C1CommandHolder();
		/// <summary>
		/// @brief 构造函数
		/// </summary>
		public dlgRationChangeSelectGLJ()
		{

			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			// Starts disabled because the designer selects tab index 3. tblC_SelectionChanged
			// enables it only while the machine tab (index 2) is selected.
			btnChange.Enabled = false;
			tblC.SelectionChanged += new EventHandler(tblC_SelectionChanged);
		}

		/// <summary>
		/// @brief 关闭窗体释放资源
		/// </summary>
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

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// @brief 窗体设计器支持所必需的方法 - 不要使用代码编辑器 
		///     修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.tblC = new Crownwood.Magic.Controls.TabControl();
            this.tabPage1 = new Crownwood.Magic.Controls.TabPage();
            this.m_Grid_ChangeManual = new BaseGrid();
            this.tabPage2 = new Crownwood.Magic.Controls.TabPage();
            this.m_Grid_ChangeMaterial = new BaseGrid();
            this.tabPage3 = new Crownwood.Magic.Controls.TabPage();
            this.m_Grid_ChangeMachine = new BaseGrid();
            this.tabPage4 = new Crownwood.Magic.Controls.TabPage();
            this.m_Grid_ChangeMachineSort = new BaseGrid();
            this.label1 = new System.Windows.Forms.Label();
            this.txtFilter = new System.Windows.Forms.TextBox();
            this.txtOut = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.btnChange = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tabPage1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeManual)).BeginInit();
            this.tabPage2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMaterial)).BeginInit();
            this.tabPage3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachine)).BeginInit();
            this.tabPage4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachineSort)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tblC
            // 
            this.tblC.Dock = System.Windows.Forms.DockStyle.Left;
            this.tblC.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
            this.tblC.Location = new System.Drawing.Point(0, 0);
            this.tblC.Name = "tblC";
            this.tblC.PositionTop = true;
            this.tblC.SelectedIndex = 3;
            this.tblC.SelectedTab = this.tabPage4;
            this.tblC.Size = new System.Drawing.Size(312, 310);
            this.tblC.TabIndex = 0;
            this.tblC.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.tabPage1,
            this.tabPage2,
            this.tabPage3,
            this.tabPage4});
            this.tblC.SelectionChanged += new System.EventHandler(this.tabControl1_SelectionChanged);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.m_Grid_ChangeManual);
            this.tabPage1.Location = new System.Drawing.Point(0, 0);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Selected = false;
            this.tabPage1.Size = new System.Drawing.Size(312, 285);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Title = "人工";
            // 
            // m_Grid_ChangeManual
            // 
            this.m_Grid_ChangeManual.AutoResize = false;
            this.m_Grid_ChangeManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
                "om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
                "gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeManual.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_ChangeManual.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_ChangeManual.ExtendLastCol = true;
            this.m_Grid_ChangeManual.GridCaption = "";
            this.m_Grid_ChangeManual.GridName = "";
            this.m_Grid_ChangeManual.isFresh = false;
            this.m_Grid_ChangeManual.Location = new System.Drawing.Point(0, 0);
            this.m_Grid_ChangeManual.Name = "m_Grid_ChangeManual";
            this.m_Grid_ChangeManual.ParentGrid = null;
            this.m_Grid_ChangeManual.PrimaryKeyName = "";
            this.m_Grid_ChangeManual.Rows.DefaultSize = 18;
            this.m_Grid_ChangeManual.ShowCursor = true;
            this.m_Grid_ChangeManual.Size = new System.Drawing.Size(312, 285);
            this.m_Grid_ChangeManual.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeManual.TabIndex = 10;
            this.m_Grid_ChangeManual.UIElement = null;
            this.m_Grid_ChangeManual.UserData = null;
            this.m_Grid_ChangeManual.UserData2 = null;
            this.m_Grid_ChangeManual.UserData3 = null;
            this.m_Grid_ChangeManual.UserData4 = null;
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.m_Grid_ChangeMaterial);
            this.tabPage2.Location = new System.Drawing.Point(0, 0);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Selected = false;
            this.tabPage2.Size = new System.Drawing.Size(312, 285);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Title = "材料";
            // 
            // m_Grid_ChangeMaterial
            // 
            this.m_Grid_ChangeMaterial.AutoResize = false;
            this.m_Grid_ChangeMaterial.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
                "om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
                "gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeMaterial.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_ChangeMaterial.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_ChangeMaterial.ExtendLastCol = true;
            this.m_Grid_ChangeMaterial.GridCaption = "";
            this.m_Grid_ChangeMaterial.GridName = "";
            this.m_Grid_ChangeMaterial.isFresh = false;
            this.m_Grid_ChangeMaterial.Location = new System.Drawing.Point(0, 0);
            this.m_Grid_ChangeMaterial.Name = "m_Grid_ChangeMaterial";
            this.m_Grid_ChangeMaterial.ParentGrid = null;
            this.m_Grid_ChangeMaterial.PrimaryKeyName = "";
            this.m_Grid_ChangeMaterial.Rows.DefaultSize = 18;
            this.m_Grid_ChangeMaterial.ShowCursor = true;
            this.m_Grid_ChangeMaterial.Size = new System.Drawing.Size(312, 285);
            this.m_Grid_ChangeMaterial.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeMaterial.TabIndex = 10;
            this.m_Grid_ChangeMaterial.UIElement = null;
            this.m_Grid_ChangeMaterial.UserData = null;
            this.m_Grid_ChangeMaterial.UserData2 = null;
            this.m_Grid_ChangeMaterial.UserData3 = null;
            this.m_Grid_ChangeMaterial.UserData4 = null;
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.m_Grid_ChangeMachine);
            this.tabPage3.Location = new System.Drawing.Point(0, 0);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Selected = false;
            this.tabPage3.Size = new System.Drawing.Size(312, 285);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Title = "机械";
            // 
            // m_Grid_ChangeMachine
            // 
            this.m_Grid_ChangeMachine.AutoResize = false;
            this.m_Grid_ChangeMachine.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
                "om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
                "gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeMachine.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_ChangeMachine.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_ChangeMachine.ExtendLastCol = true;
            this.m_Grid_ChangeMachine.GridCaption = "";
            this.m_Grid_ChangeMachine.GridName = "";
            this.m_Grid_ChangeMachine.isFresh = false;
            this.m_Grid_ChangeMachine.Location = new System.Drawing.Point(0, 0);
            this.m_Grid_ChangeMachine.Name = "m_Grid_ChangeMachine";
            this.m_Grid_ChangeMachine.ParentGrid = null;
            this.m_Grid_ChangeMachine.PrimaryKeyName = "";
            this.m_Grid_ChangeMachine.Rows.DefaultSize = 18;
            this.m_Grid_ChangeMachine.ShowCursor = true;
            this.m_Grid_ChangeMachine.Size = new System.Drawing.Size(312, 285);
            this.m_Grid_ChangeMachine.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeMachine.TabIndex = 10;
            this.m_Grid_ChangeMachine.UIElement = null;
            this.m_Grid_ChangeMachine.UserData = null;
            this.m_Grid_ChangeMachine.UserData2 = null;
            this.m_Grid_ChangeMachine.UserData3 = null;
            this.m_Grid_ChangeMachine.UserData4 = null;
            // 
            // tabPage4
            // 
            this.tabPage4.Controls.Add(this.m_Grid_ChangeMachineSort);
            this.tabPage4.Location = new System.Drawing.Point(0, 0);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Size = new System.Drawing.Size(312, 285);
            this.tabPage4.TabIndex = 3;
            this.tabPage4.Title = "机械分组";
            // 
            // m_Grid_ChangeMachineSort
            // 
            this.m_Grid_ChangeMachineSort.AutoResize = false;
            this.m_Grid_ChangeMachineSort.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBott" +
                "om;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
                "gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid_ChangeMachineSort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Grid_ChangeMachineSort.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid_ChangeMachineSort.ExtendLastCol = true;
            this.m_Grid_ChangeMachineSort.GridCaption = "";
            this.m_Grid_ChangeMachineSort.GridName = "";
            this.m_Grid_ChangeMachineSort.isFresh = false;
            this.m_Grid_ChangeMachineSort.Location = new System.Drawing.Point(0, 0);
            this.m_Grid_ChangeMachineSort.Name = "m_Grid_ChangeMachineSort";
            this.m_Grid_ChangeMachineSort.ParentGrid = null;
            this.m_Grid_ChangeMachineSort.PrimaryKeyName = "";
            this.m_Grid_ChangeMachineSort.Rows.DefaultSize = 18;
            this.m_Grid_ChangeMachineSort.ShowCursor = true;
            this.m_Grid_ChangeMachineSort.Size = new System.Drawing.Size(312, 285);
            this.m_Grid_ChangeMachineSort.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid_ChangeMachineSort.TabIndex = 11;
            this.m_Grid_ChangeMachineSort.UIElement = null;
            this.m_Grid_ChangeMachineSort.UserData = null;
            this.m_Grid_ChangeMachineSort.UserData2 = null;
            this.m_Grid_ChangeMachineSort.UserData3 = null;
            this.m_Grid_ChangeMachineSort.UserData4 = null;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 24);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(56, 23);
            this.label1.TabIndex = 1;
            this.label1.Text = "查询条件";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtFilter
            // 
            this.txtFilter.Location = new System.Drawing.Point(96, 24);
            this.txtFilter.Name = "txtFilter";
            this.txtFilter.Size = new System.Drawing.Size(152, 21);
            this.txtFilter.TabIndex = 2;
            this.txtFilter.Text = "";
            // 
            // txtOut
            // 
            this.txtOut.Location = new System.Drawing.Point(96, 88);
            this.txtOut.Name = "txtOut";
            this.txtOut.Size = new System.Drawing.Size(152, 21);
            this.txtOut.TabIndex = 4;
            this.txtOut.Text = "";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(16, 88);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(64, 23);
            this.label2.TabIndex = 3;
            this.label2.Text = "输出文本";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnChange
            // 
            this.btnChange.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnChange.Location = new System.Drawing.Point(96, 56);
            this.btnChange.Name = "btnChange";
            this.btnChange.Size = new System.Drawing.Size(24, 23);
            this.btnChange.TabIndex = 6;
            this.btnChange.Text = "#";
            this.btnChange.Click += new System.EventHandler(this.btnChange_Click);
            // 
            // btnOK
            // 
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(184, 208);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(64, 23);
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "确定";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(184, 240);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(64, 23);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "取消";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.txtFilter);
            this.groupBox1.Controls.Add(this.btnChange);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.txtOut);
            this.groupBox1.Controls.Add(this.btnOK);
            this.groupBox1.Controls.Add(this.btnCancel);
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.Location = new System.Drawing.Point(328, 16);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(264, 280);
            this.groupBox1.TabIndex = 9;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "调整明细文本处理";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(16, 56);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(56, 23);
            this.label3.TabIndex = 7;
            this.label3.Text = "连接符";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dlgRationChangeSelectGLJ
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(608, 310);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.tblC);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "dlgRationChangeSelectGLJ";
            this.ShowInTaskbar = false;
            this.Text = "定额调整明细处理";
            this.tabPage1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeManual)).EndInit();
            this.tabPage2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMaterial)).EndInit();
            this.tabPage3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachine)).EndInit();
            this.tabPage4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid_ChangeMachineSort)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

		/// <summary>
		/// Set-only and required before showing the dialog: until it is assigned, the grids hold no
		/// data and no double-click or filter handlers are attached.
		/// </summary>
		public PrjModuleFoundation TheModule
		{
			set
			{
				//人工
				m_Grid_ChangeManual.InitialBaseGrid(null, accManual);
				m_Grid_ChangeManual.GridName = "dlg_ChangeManualAdd";
				accManual.TheModuleFoundation=value;
				// Runs after the module is given to the data-access object, so the load can use
				// it.
				this.m_Grid_ChangeManual.UpdateData(true, null, null);
				//材料

				m_Grid_ChangeMaterial.InitialBaseGrid(null, accMaterial);
				m_Grid_ChangeMaterial.GridName = "dlg_m_Grid_ChangeMaterial";
				accMaterial.TheModuleFoundation=value;
				this.m_Grid_ChangeMaterial.UpdateData(true, null, null);
				// Only the material and machine grids get the filter box as UserData, matching the
				// two tabs that txtFilter_TextChanged filters.
				this.m_Grid_ChangeMaterial.UserData=this.txtFilter;

				//机械

				m_Grid_ChangeMachine.InitialBaseGrid(null, accMachine);
				m_Grid_ChangeMachine.GridName = "dlg_m_Grid_ChangeMachine";
				accMachine.TheModuleFoundation=value;
				this.m_Grid_ChangeMachine.UpdateData(true, null, null);
				this.m_Grid_ChangeMachine.UserData=this.txtFilter;

				//机械分组
				m_Grid_ChangeMachineSort.InitialBaseGrid(null, accMachineSort);
				m_Grid_ChangeMachineSort.GridName = "dlg_m_Grid_ChangeMachineSort";
				accMachineSort.TheModuleFoundation=value;
				this.m_Grid_ChangeMachineSort.UpdateData(true, null, null);
				this.m_Grid_ChangeMachineSort.DoubleClick+=new EventHandler(m_Grid_ChangeMachineSort_DoubleClick);
				this.m_Grid_ChangeMachine.DoubleClick+=new EventHandler(m_Grid_ChangeMachine_DoubleClick);
				this.m_Grid_ChangeManual.DoubleClick+=new EventHandler(m_Grid_ChangeManual_DoubleClick);
				this.m_Grid_ChangeMaterial.DoubleClick+=new EventHandler(m_Grid_ChangeMaterial_DoubleClick);
				this.txtFilter.TextChanged+=new EventHandler(txtFilter_TextChanged);
			}
		}

		private void tabControl1_SelectionChanged(object sender, System.EventArgs e)
		{
		
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			_str=this.txtOut.Text.Trim()+"";
			this.Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			_str="";
			this.Close();
		}

		private void btnChange_Click(object sender, System.EventArgs e)
		{
			// Appends "#" only when the output is non-empty and has no "#" after its first
			// character. For example "A1" becomes "A1#", while "A1#" and "A#1" are left unchanged.
			if(this.txtOut.Text.Trim().EndsWith("#"))return;
			if(this.txtOut.Text.Trim().Equals(""))return;
			if(this.txtOut.Text.Trim().IndexOf("#")>0)return;
			this.txtOut.Text=this.txtOut.Text+"#";
		}

		private void m_Grid_ChangeMachineSort_DoubleClick(object sender, EventArgs e)
		{

			BaseGrid g=this.m_Grid_ChangeMachineSort;
			if(g==null)return;
			// Ignores double-clicks on header rows or when no valid row is current.
			if(g.Row<g.Rows.Fixed||g.Row>=g.Rows.Count)return;
			// Replaces the output with "D" plus the trimmed cell, so a cell "03" gives "D03".
			txtOut.Text="D"+g[g.Row,g.ColFixed].ToString().Trim();
		}

		private void m_Grid_ChangeMachine_DoubleClick(object sender, EventArgs e)
		{
			BaseGrid g=this.m_Grid_ChangeMachine;
			if(g==null)return;
			if(g.Row<g.Rows.Fixed||g.Row>=g.Rows.Count)return;
			// After "#", the pick is appended, so "A1#" plus "B2" gives "A1#B2". Otherwise the
			// output is replaced.
			if(this.txtOut.Text.Trim().EndsWith("#"))
				this.txtOut.Text=this.txtOut.Text+g[g.Row,g.ColFixed].ToString().Trim();
			else
				this.txtOut.Text=g[g.Row,g.ColFixed].ToString().Trim();
		}

		private void m_Grid_ChangeManual_DoubleClick(object sender, EventArgs e)
		{
			BaseGrid g=this.m_Grid_ChangeManual;
			if(g==null)return;
			if(g.Row<g.Rows.Fixed||g.Row>=g.Rows.Count)return;
			txtOut.Text=g[g.Row,g.ColFixed].ToString().Trim();

		}

		private void m_Grid_ChangeMaterial_DoubleClick(object sender, EventArgs e)
		{
			BaseGrid g=this.m_Grid_ChangeMaterial;
			if(g==null)return;
			if(g.Row<g.Rows.Fixed||g.Row>=g.Rows.Count)return;
			txtOut.Text=g[g.Row,g.ColFixed].ToString().Trim();
		}

		private void txtFilter_TextChanged(object sender, EventArgs e)
		{
			// Only the material (1) and machine (2) tabs are filtered; typing on the other tabs
			// changes nothing.
			if (tblC.SelectedIndex == 1)
			{
				FilterRows(m_Grid_ChangeMaterial);
			}
			else if (tblC.SelectedIndex == 2)
			{
				FilterRows(m_Grid_ChangeMachine);
			}
		}

		private StringBuilder m_Filter = new StringBuilder();
		private void FilterRows(BaseGrid grid)
		{
			// The builder is a shared field, so it is cleared to keep the previous filter from
			// accumulating.
			m_Filter.Length = 0;
			if (txtFilter.Text.Trim().Length > 0)
			{
				string strValue = txtFilter.Text.Trim();
				// Removes % and ' so the typed text cannot end the quoted LIKE literal or add its
				// own wildcards.
				strValue = strValue.Replace("%", "").Replace("'", "");
				StringBuilder sbValue = new StringBuilder();
				foreach (char c in strValue)
				{
					// Wraps *, [ and ] in brackets so RowFilter's LIKE treats them literally. For
					// example "a*b" becomes "a[*]b", then "%a[*]b%".
					if (c == '*' || c == '[' || c == ']') sbValue.Append('[').Append(c).Append(']');
					else sbValue.Append(c);
				}
				strValue = sbValue.ToString();
				strValue = "%" + strValue + "%";		

				 m_Filter.Append(" Spell LIKE '" + strValue + "' OR GljCode LIKE '" + strValue + "' OR Name LIKE '" + strValue + "'");	
			}
			// An empty box yields an empty filter, which shows all rows of the grid's first table.
			grid.PrjDataAccess.m_DataSet.Tables[0].DefaultView.RowFilter = m_Filter.ToString();
		}

		private void tblC_SelectionChanged(object sender, EventArgs e)
		{
			btnChange.Enabled=this.tblC.SelectedIndex==2;
		}

	}
}
