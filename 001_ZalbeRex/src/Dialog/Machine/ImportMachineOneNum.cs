/*
 * A dialog that lists the machine-shift categories for the project's current ration sort and
 * returns the one the user picks in NumSortID. On Load it fills the list from the database and
 * subscribes to Application.Idle, which keeps the Import button enabled only while an item is
 * selected. Import sets DialogResult to OK and stores the chosen ID. Dispose removes the Idle
 * handler.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
namespace ZalbeRex.Dialog.Machine
{
	/// <summary>
	/// 机械台班分类导入。
	/// </summary>
	public class ImportMachineOneNum :BaseForm
	{
		private System.Windows.Forms.ListBox listMachineOneNumSort;
		private System.Windows.Forms.Button ButtonImport;
		private System.Windows.Forms.Button ButtonClose;
		/// <summary> 
		/// 必需的设计器变量。
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		//定义变量
		public PrjModule TheModule=null;
		/// <summary>
		/// Holds -999 until Import is clicked, so a caller that gets Cancel should not read it.
		/// </summary>
		public int NumSortID=-999;
		public ImportMachineOneNum()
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
				// The Idle event is static, so the handler added in Load must be removed here or
				// the closed form stays referenced and keeps getting Idle calls.
				Application.Idle -= new EventHandler(Application_Idle);
				if (components != null) 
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
            this.listMachineOneNumSort = new System.Windows.Forms.ListBox();
            this.ButtonImport = new System.Windows.Forms.Button();
            this.ButtonClose = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // listMachineOneNumSort
            // 
            this.listMachineOneNumSort.ItemHeight = 12;
            this.listMachineOneNumSort.Location = new System.Drawing.Point(0, 0);
            this.listMachineOneNumSort.Name = "listMachineOneNumSort";
            this.listMachineOneNumSort.Size = new System.Drawing.Size(424, 244);
            this.listMachineOneNumSort.TabIndex = 0;
            // 
            // ButtonImport
            // 
            this.ButtonImport.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonImport.Location = new System.Drawing.Point(232, 256);
            this.ButtonImport.Name = "ButtonImport";
            this.ButtonImport.TabIndex = 1;
            this.ButtonImport.Text = "导入";
            this.ButtonImport.Click += new System.EventHandler(this.Import_Click);
            // 
            // ButtonClose
            // 
            this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonClose.Location = new System.Drawing.Point(328, 256);
            this.ButtonClose.Name = "ButtonClose";
            this.ButtonClose.TabIndex = 2;
            this.ButtonClose.Text = "关闭";
            // 
            // ImportMachineOneNum
            // 
            this.AcceptButton = this.ButtonImport;
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.ButtonClose;
            this.ClientSize = new System.Drawing.Size(424, 286);
            this.Controls.Add(this.ButtonClose);
            this.Controls.Add(this.ButtonImport);
            this.Controls.Add(this.listMachineOneNumSort);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "ImportMachineOneNum";
            this.Load += new System.EventHandler(this.ImportMachineOneNum_Load);
            this.ResumeLayout(false);

		}
		#endregion

        private void ImportMachineOneNum_Load(object sender, System.EventArgs e)
        {
            // Without a module there is nothing to query, so the list stays empty and no Idle
            // handler is added.
            if (TheModule == null) return;
            // Only rows whose RationSort equals the ID of TheGlobalRationSort on the module's
            // m_PrjMachineMain are loaded.
            DataSet ds = TheModule.ExecuteDataset(CommandType.Text, "SELECT OneNumSortID, OneNumSort FROM SDFOUNDATION.dbo.GljMachineOneNumSort where RationSort=" + TheModule.m_PrjMachineMain.TheGlobalRationSort.ID);
            listMachineOneNumSort.DataSource = ds.Tables[0];
            listMachineOneNumSort.DisplayMember = "OneNumSort";
            listMachineOneNumSort.ValueMember = "OneNumSortID";
            // Clears the selection that binding applies, so the Import button starts disabled.
            listMachineOneNumSort.SelectedIndex = -1;
            Application.Idle += new EventHandler(Application_Idle);  
        }

        /// <summary>
        /// DialogResult is set before Close, so ShowDialog returns OK to the caller.
        /// </summary>
        private void Import_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            // SelectedValue is the OneNumSortID column of the selected row, turned into text and
            // then into an int.
            NumSortID = int.Parse(listMachineOneNumSort.SelectedValue.ToString());
            this.Close();
        }

        private void Application_Idle(object sender, EventArgs e)
        {
            // Runs each time the message loop goes idle, so the button follows the list's
            // selection.
            ButtonImport.Enabled = listMachineOneNumSort.SelectedIndex >= 0;
        }

	}
}
