/*
 * Shows one machine's first-fee row in a grid bound to a PrjComputeMachineFee accessor. The
 * TheModule setter does all the loading: it hands the module and machine code to the accessor,
 * binds the grid to it, fills it and then calls showsingle. The Close button only ends the dialog
 * with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog.Common
{
	/// <summary>
	/// 计算机械一类费用：edits the first-fee record of one machine (PriceMachineFirstFee) in the
	/// PrjComputeMachineFee grid, which works out depreciation, repair, replacement and
	/// installation fees after each edit and saves the row. Set _gljcode before TheModule: the
	/// module setter loads the grid and shows only that machine.
	/// </summary>
	public class dlgComputeMachineFirstFee : Form
	{
		public BaseGrid m_GridFirstFee;
		private Panel panelBottom;
		private Button buttonClose;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Created with the form and reused, so setting TheModule again reloads the grid with the
		/// current _gljcode.
		/// </summary>
		private PrjComputeMachineFee acc = new PrjComputeMachineFee();
		private PrjModule _module;

		/// <summary>机械代号</summary>
		public string _gljcode = "";

		public dlgComputeMachineFirstFee()
		{
			InitializeComponent();
		}

		public PrjModule TheModule
		{
			get { return _module; }
			set
			{
				_module = value;
				acc.TheModule = value;
				// The code is copied only here, so changing _gljcode after TheModule has no effect
				// until the setter runs again.
				acc._gljcode = _gljcode;
				m_GridFirstFee.InitialBaseGrid(null, acc);
				// Replaces the GridName that InitializeComponent set.
				m_GridFirstFee.GridName = "Machine_Compute_FirstFee";
				m_GridFirstFee.UpdateData(true, null, null);
				acc.showsingle();
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows 窗体设计器生成的代码
		private void InitializeComponent()
		{
			this.m_GridFirstFee = new ZalbeRex.BaseGrid();
			this.panelBottom = new Panel();
			this.buttonClose = new Button();
			((System.ComponentModel.ISupportInitialize)(this.m_GridFirstFee)).BeginInit();
			this.panelBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_GridFirstFee
			// 
			this.m_GridFirstFee.Dock = DockStyle.Fill;
			this.m_GridFirstFee.ExtendLastCol = true;
			this.m_GridFirstFee.GridCaption = "";
			this.m_GridFirstFee.GridName = "GRIDSTATUS_ComputeMachineFirstFee";
			this.m_GridFirstFee.Location = new Point(0, 0);
			this.m_GridFirstFee.Name = "m_GridFirstFee";
			this.m_GridFirstFee.ParentGrid = null;
			this.m_GridFirstFee.PrimaryKeyName = "";
			this.m_GridFirstFee.Rows.DefaultSize = 18;
			this.m_GridFirstFee.Size = new Size(800, 120);
			this.m_GridFirstFee.TabIndex = 0;
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.Add(this.buttonClose);
			this.panelBottom.Dock = DockStyle.Bottom;
			this.panelBottom.Location = new Point(0, 120);
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new Size(800, 36);
			this.panelBottom.TabIndex = 1;
			// 
			// buttonClose
			// 
			this.buttonClose.DialogResult = DialogResult.OK;
			this.buttonClose.FlatStyle = FlatStyle.System;
			this.buttonClose.Location = new Point(712, 7);
			this.buttonClose.Name = "buttonClose";
			this.buttonClose.TabIndex = 0;
			this.buttonClose.Text = "关闭";
			// 
			// dlgComputeMachineFirstFee
			// 
			this.AcceptButton = this.buttonClose;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonClose;
			this.ClientSize = new Size(800, 156);
			this.Controls.Add(this.m_GridFirstFee);
			this.Controls.Add(this.panelBottom);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "dlgComputeMachineFirstFee";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "计算机械一类费用";
			((System.ComponentModel.ISupportInitialize)(this.m_GridFirstFee)).EndInit();
			this.panelBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
