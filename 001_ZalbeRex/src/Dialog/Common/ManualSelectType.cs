/*
 * Each dictionary entry's key goes into a parallel ArrayList at the same index as its display text
 * in the combo box, so the selected index maps back to a key. Both lists start on their first
 * entry when they are not empty. Only the OK button sets _isOK; Cancel, Esc or the window's close
 * box leave it false.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using ZalbeRex.Static;

namespace ZalbeRex.Dialog.Common
{
	/// <summary>
	/// 设置地区类别和工程类别：chooses the area kind and the engineering type that are then written
	/// to every labour row. The lists are the ones the labour grid maps its AreaKind and EngineeType
	/// columns with (ManualAreaDic, EngineeType); _areaType and _Etype are their keys.
	/// </summary>
	public class ManualSelectType : Form
	{
		private Label labelArea;
		private Label labelEType;
		private ComboBox cmbArea;
		private ComboBox cmbEType;
		private Button buttonOK;
		private Button buttonCancel;
		private System.ComponentModel.Container components = null;

		private bool _ok = false;
		/// <summary>
		/// Each key list must stay the same length and order as its combo box's items; adding items
		/// elsewhere would shift the mapping.
		/// </summary>
		private ArrayList _areaKeys = new ArrayList();
		private ArrayList _eTypeKeys = new ArrayList();

		public ManualSelectType(PrjModule module)
		{
			InitializeComponent();
			// The area list is built from the project's RationSortID, so it differs between ration
			// sorts, while the engineering types come from a dictionary built with no arguments.
			ManualAreaDic areaDic = new ManualAreaDic(module, module.m_PrjProperty.RationSortID);
			foreach (DictionaryEntry entry in areaDic.dic)
			{
				_areaKeys.Add(entry.Key);
				cmbArea.Items.Add(entry.Value);
			}
			EngineeType eTypeDic = new EngineeType();
			foreach (DictionaryEntry entry in eTypeDic.dic)
			{
				_eTypeKeys.Add(entry.Key);
				cmbEType.Items.Add(entry.Value);
			}
			// With no items, SelectedIndex stays -1 and the key property returns null.
			if (cmbArea.Items.Count > 0) cmbArea.SelectedIndex = 0;
			if (cmbEType.Items.Count > 0) cmbEType.SelectedIndex = 0;
		}

		/// <summary>确定关闭</summary>
		public bool _isOK
		{
			get { return _ok; }
		}

		/// <summary>地区类别的键（PriceManualArea.ID）</summary>
		public object _areaType
		{
			// Picking the third entry gives index 2 and returns _areaKeys[2], the key added
			// together with that text.
			get { return cmbArea.SelectedIndex < 0 ? null : _areaKeys[cmbArea.SelectedIndex]; }
		}

		/// <summary>工程类别的键</summary>
		public object _Etype
		{
			get { return cmbEType.SelectedIndex < 0 ? null : _eTypeKeys[cmbEType.SelectedIndex]; }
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
			this.labelArea = new Label();
			this.labelEType = new Label();
			this.cmbArea = new ComboBox();
			this.cmbEType = new ComboBox();
			this.buttonOK = new Button();
			this.buttonCancel = new Button();
			this.SuspendLayout();
			// 
			// labelArea
			// 
			this.labelArea.Location = new Point(12, 15);
			this.labelArea.Name = "labelArea";
			this.labelArea.Size = new Size(72, 18);
			this.labelArea.TabIndex = 0;
			this.labelArea.Text = "地区类别";
			// 
			// cmbArea
			// 
			this.cmbArea.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbArea.Location = new Point(88, 12);
			this.cmbArea.Name = "cmbArea";
			this.cmbArea.Size = new Size(200, 20);
			this.cmbArea.TabIndex = 1;
			// 
			// labelEType
			// 
			this.labelEType.Location = new Point(12, 43);
			this.labelEType.Name = "labelEType";
			this.labelEType.Size = new Size(72, 18);
			this.labelEType.TabIndex = 2;
			this.labelEType.Text = "工程类别";
			// 
			// cmbEType
			// 
			this.cmbEType.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbEType.Location = new Point(88, 40);
			this.cmbEType.Name = "cmbEType";
			this.cmbEType.Size = new Size(200, 20);
			this.cmbEType.TabIndex = 3;
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = FlatStyle.System;
			this.buttonOK.Location = new Point(132, 72);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 4;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = DialogResult.Cancel;
			this.buttonCancel.FlatStyle = FlatStyle.System;
			this.buttonCancel.Location = new Point(213, 72);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 5;
			this.buttonCancel.Text = "取消";
			// 
			// ManualSelectType
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new Size(300, 106);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.cmbEType);
			this.Controls.Add(this.labelEType);
			this.Controls.Add(this.cmbArea);
			this.Controls.Add(this.labelArea);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ManualSelectType";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "设置人工类别";
			this.ResumeLayout(false);
		}
		#endregion

		private void buttonOK_Click(object sender, EventArgs e)
		{
			// The flag is set before Close so a caller checking _isOK after ShowDialog sees true.
			_ok = true;
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
