/*
 * A fixed-size dialog that shows the cross-region labour ratios in a grid. Setting TheModule fills
 * the grid from a new PrjManual2013sd bound to that module. The OK and Cancel buttons both only
 * close the form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.Dialog.ManualConst
{
	/// <summary>
	/// 人工跨区设置。
	/// </summary>
	public class Manual2013Sd : BaseForm
	{
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// The TheModule setter fills and renames this grid, and it is public so callers can reach
        /// it.
        /// </summary>
        public BaseGrid m_Grid;
        private PrjModule _theModule;

		public Manual2013Sd()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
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
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            this.m_Grid = new BaseGrid();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
            this.SuspendLayout();
            // 
            // m_Grid
            // 
            this.m_Grid.AutoResize = false;
            this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
                "\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
                "}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid.ExtendLastCol = true;
            this.m_Grid.GridCaption = "";
            this.m_Grid.GridName = "GRIDSTATUS_ChangeWay";
            this.m_Grid.isFresh = false;
            this.m_Grid.Location = new System.Drawing.Point(8, 32);
            this.m_Grid.Name = "m_Grid";
            this.m_Grid.ParentGrid = null;
            this.m_Grid.PrimaryKeyName = "";
            this.m_Grid.Rows.DefaultSize = 18;
            this.m_Grid.ScrollTips = true;
            this.m_Grid.ShowCursor = true;
            this.m_Grid.Size = new System.Drawing.Size(424, 224);
            this.m_Grid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
                "Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
                "Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdi" +
                "tor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
                "ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bot" +
                "h;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDark" +
                "Dark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
                "total2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDa" +
                "rkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Grid.TabIndex = 5;
            this.m_Grid.UIElement = null;
            this.m_Grid.UserData = null;
            this.m_Grid.UserData2 = null;
            this.m_Grid.UserData3 = null;
            this.m_Grid.UserData4 = null;
            // 
            // btnOK
            // 
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(256, 288);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 6;
            this.btnOK.Text = "确定";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(352, 288);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "取消";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(128, 16);
            this.label1.TabIndex = 8;
            this.label1.Text = "设置跨区人工比例";
            // 
            // Manual2013Sd
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(440, 336);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.m_Grid);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Manual2013Sd";
            this.ShowInTaskbar = false;
            this.Text = "人工跨区设置";
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
            this.ResumeLayout(false);

		}

		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Closes without setting DialogResult.
			this.Close();
		}
        public PrjModule TheModule
        {
            // The property is write-only, and this setter is the only thing that loads the grid.
            set
            {
                PrjManual2013sd newConst = new PrjManual2013sd();
                // The grid is bound to the new source before that source gets its module.
                m_Grid.InitialBaseGrid(null, newConst);
                newConst.TheModule = value;
                // Replaces the grid name given in the designer before the data is loaded.
                m_Grid.GridName = "dlg_Manual2013sd";
                // Loads the rows into the grid, which by now has its source, that source's module
                // and its final name.
                m_Grid.UpdateData(true, null, null);
                // Sorting is turned off after loading, so users cannot reorder the rows.
                m_Grid.AllowSorting = AllowSortingEnum.None;
                _theModule = value;
            }
        }
	}
}
