using System;
using System.Data.OleDb;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex
{
	/// <summary>
	/// 项目属性主窗体 独立费用
	/// </summary>
	public partial class FormItemPageFee : System.Windows.Forms.Form
	{

		#region Windows 窗体设计器生成的代码

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormItemPageFee));
            this.btnData = new System.Windows.Forms.Button();
            this.CF = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.c1AutoCalc = new C1.Win.C1FlexGrid.C1AutoCalc(this.components);
            this.btnParmMake = new System.Windows.Forms.Button();
            this.toolBarTop = new MyToolBar.MyToolBar();
            ((System.ComponentModel.ISupportInitialize)(this.CF)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.c1AutoCalc)).BeginInit();
            this.SuspendLayout();
            // 
            // btnData
            // 
            this.btnData.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnData.Image = ((System.Drawing.Image)(resources.GetObject("btnData.Image")));
            this.btnData.Location = new System.Drawing.Point(0, 80);
            this.btnData.Name = "btnData";
            this.btnData.Size = new System.Drawing.Size(24, 24);
            this.btnData.TabIndex = 10;
            this.btnData.Visible = false;
            this.btnData.Click += new System.EventHandler(this.btnData_Click);
            // 
            // CF
            // 
            this.CF.AllowEditing = false;
            this.CF.AllowFreezing = ((C1.Win.C1FlexGrid.AllowFreezingEnum)((C1.Win.C1FlexGrid.AllowFreezingEnum.Columns | C1.Win.C1FlexGrid.AllowFreezingEnum.Rows)));
            this.CF.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill;
            this.CF.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.CF.BackColor = System.Drawing.SystemColors.Window;
            this.CF.ExtendLastCol = true;
            this.CF.ForeColor = System.Drawing.Color.Black;
            this.CF.Location = new System.Drawing.Point(0, 40);
            this.CF.Name = "CF";
            this.CF.Size = new System.Drawing.Size(734, 334);
            this.CF.StyleInfo = @"<Styles><Normal><Border Color=""White"" aintColor=""ControlDark"" Style=""Thick"" /><Font Size=""10.5"" /></Normal><Solid Color=""ControlDark"" /><Control><Font Size=""10.5"" /></Control><Highlight><Font Size=""10.5"" /></Highlight><Alternate><Font Size=""10.5"" /></Alternate><Focus><Font Size=""10.5"" /></Focus><FocusHighlight><Font Size=""10.5"" /></FocusHighlight><Editor><Font Size=""10.5"" /></Editor><GridLines><Baseline Color=""White"" /></GridLines></Styles>";
            this.CF.TabIndex = 1668;
            this.CF.BeforeEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.CF_BeforeEdit);
            this.CF.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.CF_AfterEdit);
            // 
            // btnParmMake
            // 
            this.btnParmMake.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.btnParmMake.Location = new System.Drawing.Point(32, 80);
            this.btnParmMake.Name = "btnParmMake";
            this.btnParmMake.Size = new System.Drawing.Size(24, 24);
            this.btnParmMake.TabIndex = 1669;
            this.btnParmMake.Text = "...";
            this.btnParmMake.Visible = false;
            this.btnParmMake.Click += new System.EventHandler(this.btnParmMake_Click);
            // 
            // toolBarTop
            // 
            this.toolBarTop.BorderStyle = Crownwood.Magic.Common.BorderStyle.FixedSingle;
            this.toolBarTop.ImageList = null;
            this.toolBarTop.Location = new System.Drawing.Point(0, 0);
            this.toolBarTop.Name = "toolBarTop";
            this.toolBarTop.ShowToolTips = true;
            this.toolBarTop.Size = new System.Drawing.Size(694, 39);
            this.toolBarTop.TabIndex = 1670;
            this.toolBarTop.ButtonClick += new MyToolBar.MyToolBar.ClickEventHandler(this.toolBarTop_ButtonClick);
            this.toolBarTop.ComboSelectionChanged += new MyToolBar.MyToolBar.SelectionChangedEventHandler(this.toolBarTop_ComboSelectionChanged);
            // 
            // FormItemPageFee
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(736, 373);
            this.Controls.Add(this.toolBarTop);
            this.Controls.Add(this.btnParmMake);
            this.Controls.Add(this.btnData);
            this.Controls.Add(this.CF);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormItemPageFee";
            this.Text = "独立费用设置";
            ((System.ComponentModel.ISupportInitialize)(this.CF)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.c1AutoCalc)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

	}
}
