using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Command;

namespace ZalbeRex.Dialog.DlgBaseDPrice
{
	/// <summary>
	/// 基础电价计算：edits the tree of electricity supply parts (PrjBaseDPriceTree: name, hours and
	/// price of each part); the server works out the totals of the parent rows after each change.
	/// OK hands back the price of the first (top) row in baseD; baseD stays null when the dialog is
	/// cancelled or holds no row. Set holder and isCando before TheModule, whose setter builds the
	/// grid and its toolbar.
	/// </summary>
	public class DBasePrice : Form
	{
		private Panel panelTop;
		private BaseTree m_TreeBaseD;
		private Panel panelBottom;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private PrjBaseDPriceTree acc = new PrjBaseDPriceTree();
		private PrjModule _module;
		private object _baseD = null;

		/// <summary>命令容器，用于生成表格工具条</summary>
		public C1CommandHolder holder;

		/// <summary>是否允许修改</summary>
		public bool isCando = true;

		public DBasePrice()
		{
			InitializeComponent();
		}

		/// <summary>基础电价，未确定时为 null</summary>
		public object baseD
		{
			get { return _baseD; }
		}

		public PrjModule TheModule
		{
			get { return _module; }
			set
			{
				_module = value;
				acc.TheModule = value;
				m_TreeBaseD.InitialBaseTree(null, acc);
				m_TreeBaseD.GridName = "DFS_BaseDPrice";
				if (holder != null)
				{
					m_TreeBaseD.UIElement = new global::UI.UIElement(holder);
					if (isCando)
					{
						C1ToolBar toolbar = m_TreeBaseD.UIElement.CustmerToolBar("删除|同级插入|下级插入|上移|下移|升级|降级");
						toolbar.Dock = DockStyle.Top;
						panelTop.Controls.Add(toolbar);
					}
				}
				m_TreeBaseD.UpdateData(true, null, null);
				m_TreeBaseD.AllowEditing = isCando;
				buttonOK.Enabled = isCando;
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
			this.panelTop = new Panel();
			this.m_TreeBaseD = new ZalbeRex.BaseTree();
			this.panelBottom = new Panel();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			((System.ComponentModel.ISupportInitialize)(this.m_TreeBaseD)).BeginInit();
			this.panelBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// panelTop
			// 
			this.panelTop.Dock = DockStyle.Top;
			this.panelTop.Name = "panelTop";
			this.panelTop.Size = new Size(640, 28);
			this.panelTop.TabIndex = 0;
			// 
			// m_TreeBaseD
			// 
			this.m_TreeBaseD.Dock = DockStyle.Fill;
			this.m_TreeBaseD.ExtendLastCol = true;
			this.m_TreeBaseD.GridCaption = "";
			this.m_TreeBaseD.GridName = "GRIDSTATUS_BaseDPrice";
			this.m_TreeBaseD.Name = "m_TreeBaseD";
			this.m_TreeBaseD.ParentGrid = null;
			this.m_TreeBaseD.PrimaryKeyName = "";
			this.m_TreeBaseD.Rows.DefaultSize = 18;
			this.m_TreeBaseD.Size = new Size(640, 336);
			this.m_TreeBaseD.TabIndex = 1;
			// 
			// panelBottom
			// 
			this.panelBottom.Controls.Add(this.buttonOK);
			this.panelBottom.Controls.Add(this.buttonCancel);
			this.panelBottom.Dock = DockStyle.Bottom;
			this.panelBottom.Name = "panelBottom";
			this.panelBottom.Size = new Size(640, 36);
			this.panelBottom.TabIndex = 2;
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(472, 7);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 0;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(553, 7);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 1;
			this.buttonCancel.Text = "取消";
			// 
			// DBasePrice
			// 
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(640, 400);
			this.Controls.Add(this.m_TreeBaseD);
			this.Controls.Add(this.panelTop);
			this.Controls.Add(this.panelBottom);
			this.MinimizeBox = false;
			this.Name = "DBasePrice";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "基础电价计算";
			((System.ComponentModel.ISupportInitialize)(this.m_TreeBaseD)).EndInit();
			this.panelBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private void buttonOK_Click(object sender, EventArgs e)
		{
			m_TreeBaseD.FinishEditing();
			// The totals are worked out again so the top row carries the price of the whole tree.
			acc.computeBaseD();
			m_TreeBaseD.UpdateData(true, null, null);
			if (acc.TheDataTable != null && acc.TheDataTable.Rows.Count > 0)
				_baseD = acc.TheDataTable.DefaultView.Count > 0
					? acc.TheDataTable.DefaultView[0].Row[PrjBaseDPriceTreeCols.price]
					: acc.TheDataTable.Rows[0][PrjBaseDPriceTreeCols.price];
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
