using System;
using System.Data.OleDb;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex
{
	/// <summary>
	/// 项目属性主窗体 建设征地和移民安置补偿
	/// </summary>
	public partial class FormItemPageConstructAndMove : System.Windows.Forms.Form
	{
		#region Windows 窗体设计器生成的代码

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormItemPageConstructAndMove));
            this.tabGZ = new Crownwood.Magic.Controls.TabPage();
            this.CF = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.btnClayGravelSources = new System.Windows.Forms.Button();
            this.toolBarTop = new MyToolBar.MyToolBar();
            this.SuspendLayout();
            // 
            // tabGZ
            // 
            this.tabGZ.Location = new System.Drawing.Point(0, 0);
            this.tabGZ.Name = "tabGZ";
            this.tabGZ.Selected = false;
            this.tabGZ.Size = new System.Drawing.Size(736, 373);
            this.tabGZ.TabIndex = 18;
            this.tabGZ.Title = "挂征";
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
            this.CF.Location = new System.Drawing.Point(2, 40);
            this.CF.Name = "CF";
            this.CF.Size = new System.Drawing.Size(734, 355);
            this.CF.StyleInfo = @"<Styles><Normal><Border Color=""White"" aintColor=""ControlDark"" Style=""Thick"" /><Font Size=""10.5"" /></Normal><Solid Color=""ControlDark"" /><Control><Font Size=""10.5"" /></Control><Highlight><Font Size=""10.5"" /></Highlight><Alternate><Font Size=""10.5"" /></Alternate><Focus><Font Size=""10.5"" /></Focus><FocusHighlight><Font Size=""10.5"" /></FocusHighlight><Editor><Font Size=""10.5"" /></Editor><GridLines><Baseline Color=""White"" /></GridLines></Styles>";
            this.CF.TabIndex = 1666;
            this.CF.BeforeEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.CF_BeforeEdit);
            this.CF.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.CF_AfterEdit);
            this.CF.DoubleClick += new System.EventHandler(this.CF_DoubleClick);
            // 
            // btnClayGravelSources
            // 
            this.btnClayGravelSources.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnClayGravelSources.Image = ((System.Drawing.Image)(resources.GetObject("btnClayGravelSources.Image")));
            this.btnClayGravelSources.Location = new System.Drawing.Point(2, 40);
            this.btnClayGravelSources.Name = "btnClayGravelSources";
            this.btnClayGravelSources.Size = new System.Drawing.Size(24, 24);
            this.btnClayGravelSources.TabIndex = 1670;
            this.btnClayGravelSources.Visible = false;
            this.btnClayGravelSources.Click += new System.EventHandler(this.btnClayGravelSources_Click);
            // 
            // toolBarTop
            // 
            this.toolBarTop.BorderStyle = Crownwood.Magic.Common.BorderStyle.FixedSingle;
            this.toolBarTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.toolBarTop.ImageList = null;
            this.toolBarTop.Location = new System.Drawing.Point(0, 0);
            this.toolBarTop.Name = "toolBarTop";
            this.toolBarTop.ShowToolTips = true;
            this.toolBarTop.Size = new System.Drawing.Size(736, 39);
            this.toolBarTop.TabIndex = 1669;
            this.toolBarTop.ButtonClick += new MyToolBar.MyToolBar.ClickEventHandler(this.toolBarTop_ButtonClick);
            this.toolBarTop.ComboSelectionChanged += new MyToolBar.MyToolBar.SelectionChangedEventHandler(this.toolBarTop_ComboSelectionChanged);
            // 
            // FormItemPageConstructAndMove
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(736, 373);
            this.Controls.Add(this.btnClayGravelSources);
            this.Controls.Add(this.CF);
            this.Controls.Add(this.toolBarTop);
            this.Name = "FormItemPageConstructAndMove";
            this.Text = "FormItemPageConstructAndMove";
            this.ResumeLayout(false);

		}
		#endregion

	}
}
