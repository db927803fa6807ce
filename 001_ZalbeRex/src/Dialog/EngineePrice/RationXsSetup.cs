/*
 * Dialog that collects three coefficient strings (manual, material, machine), each paired with a
 * checkbox that enables its text box. The constructor takes an encoded string, and special()
 * presets the checkboxes and texts from it. On OK the three texts are copied into the public
 * ...Num fields, which the caller reads along with the public checkboxes. While the form is open,
 * an Application.Idle handler keeps each text box's Enabled state in step with its checkbox.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using UI;
namespace ZalbeRex.Dialog.EngineePrice
{
	/// <summary>
	/// RationXsSetup 的摘要说明。
	/// </summary>
	public class RationXsSetup : BaseForm
	{
		private System.Windows.Forms.TextBox textManual;
		private System.Windows.Forms.TextBox textMaterial;
		private System.Windows.Forms.TextBox textMachine;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.Button buttonCancel;
		public System.Windows.Forms.CheckBox checkManual;
		public System.Windows.Forms.CheckBox checkMeterial;
		public System.Windows.Forms.CheckBox checkMachine;
		private System.ComponentModel.IContainer components = null;
		
		/// <summary>
		/// Encoded preset string passed to the constructor; an empty string keeps the designer
		/// defaults.
		/// </summary>
		private string _instr="";
		
		public string ManualNum="1.0";	//人工系数
		public string MaterialNum="1.0";//材料系数
		public string MachineNum="1.0"; //机械系数

		public RationXsSetup(string  detailstate)
		{
			
			InitializeComponent();
			// Must be stored before special() runs, because special() parses this field.
			this._instr=detailstate;
			special();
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
			this.textManual = new System.Windows.Forms.TextBox();
			this.textMaterial = new System.Windows.Forms.TextBox();
			this.textMachine = new System.Windows.Forms.TextBox();
			this.buttonOK = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.checkManual = new System.Windows.Forms.CheckBox();
			this.checkMeterial = new System.Windows.Forms.CheckBox();
			this.checkMachine = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// textManual
			// 
			this.textManual.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.textManual.Location = new System.Drawing.Point(136, 24);
			this.textManual.Name = "textManual";
			this.textManual.Size = new System.Drawing.Size(144, 21);
			this.textManual.TabIndex = 0;
			this.textManual.Text = "1.0";
			// 
			// textMaterial
			// 
			this.textMaterial.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.textMaterial.Location = new System.Drawing.Point(136, 64);
			this.textMaterial.Name = "textMaterial";
			this.textMaterial.Size = new System.Drawing.Size(144, 21);
			this.textMaterial.TabIndex = 3;
			this.textMaterial.Text = "1.0";
			// 
			// textMachine
			// 
			this.textMachine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.textMachine.Location = new System.Drawing.Point(136, 104);
			this.textMachine.Name = "textMachine";
			this.textMachine.Size = new System.Drawing.Size(144, 21);
			this.textMachine.TabIndex = 5;
			this.textMachine.Text = "1.0";
			// 
			// buttonOK
			// 
			this.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.buttonOK.Location = new System.Drawing.Point(96, 152);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 6;
			this.buttonOK.Text = "确定";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.buttonCancel.Location = new System.Drawing.Point(192, 152);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 0;
			this.buttonCancel.Text = "取消";
			// 
			// checkManual
			// 
			this.checkManual.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.checkManual.Location = new System.Drawing.Point(48, 21);
			this.checkManual.Name = "checkManual";
			this.checkManual.Size = new System.Drawing.Size(80, 24);
			this.checkManual.TabIndex = 7;
			this.checkManual.Text = "人工系数";
			// 
			// checkMeterial
			// 
			this.checkMeterial.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.checkMeterial.Location = new System.Drawing.Point(48, 61);
			this.checkMeterial.Name = "checkMeterial";
			this.checkMeterial.Size = new System.Drawing.Size(80, 24);
			this.checkMeterial.TabIndex = 8;
			this.checkMeterial.Text = "材料系数";
			// 
			// checkMachine
			// 
			this.checkMachine.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.checkMachine.Location = new System.Drawing.Point(48, 101);
			this.checkMachine.Name = "checkMachine";
			this.checkMachine.Size = new System.Drawing.Size(80, 24);
			this.checkMachine.TabIndex = 9;
			this.checkMachine.Text = "机械系数";
			// 
			// RationXsSetup
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(322, 192);
			this.Controls.Add(this.checkMachine);
			this.Controls.Add(this.checkMeterial);
			this.Controls.Add(this.checkManual);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.textMachine);
			this.Controls.Add(this.textMaterial);
			this.Controls.Add(this.textManual);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RationXsSetup";
			this.ShowInTaskbar = false;
			this.Text = "设置系数";
			this.Load += new System.EventHandler(this.RationXsSetup_Load);
			this.ResumeLayout(false);

		}
		#endregion



		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Setting DialogResult closes the modal dialog. The texts are copied exactly as
				// typed, without parsing, whether or not their checkbox is checked.
				this.DialogResult=DialogResult.OK;
				this.ManualNum=this.textManual.Text;
				this.MaterialNum=this.textMaterial.Text;
				this.MachineNum=this.textMachine.Text;
			}
			catch(Exception){}
		}

		private void RationXsSetup_Load(object sender, System.EventArgs e)
		{
			// Application.Idle is a static event, so the handler is removed again on Closed to
			// stop it running for a closed form.
			Application.Idle+=new EventHandler(Application_Idle);
			this.Closed+=new EventHandler(RationXsSetup_Closed);
		}

		private void RationXsSetup_Closed(object sender, System.EventArgs e)
		{
			Application.Idle-=new EventHandler(Application_Idle);
			this.Closed-=new EventHandler(RationXsSetup_Closed);
		}

		private void Application_Idle(object sender,System.EventArgs e)
		{
			this.textManual.Enabled=this.checkManual.Checked;
			this.textMaterial.Enabled=this.checkMeterial.Checked;
			this.textMachine.Enabled=this.checkMachine.Checked;
		}	
		
		private void special()  //解析处理【】传递过来的参数
		{
			if (this._instr.Equals("")) return;
			// "B[xyz]B" carries three flag characters for the checkboxes, while "A[..]A", "C[..]C"
			// and "J[..]J" carry the manual, material and machine texts.
			int Ast=_instr.IndexOf("B[",0);
			int Aen=_instr.IndexOf("]B",0);

			int Bst=_instr.IndexOf("A[",0);
			int Ben=_instr.IndexOf("]A",0);

			int Cst=_instr.IndexOf("C[",0);
			int Cen=_instr.IndexOf("]C",0);

			int Dst=_instr.IndexOf("J[",0);
			int Den=_instr.IndexOf("]J",0);

			// The flag block may start at index 0, but each text block is used only when its start
			// marker lies past index 0. Example: "B[101]BA[1.2]A" checks manual and machine, and
			// sets textManual to "1.2" via Substring(9, 12-7-2).
			if (Ast>=0&&Aen>0)
			{
				string t=this._instr.Substring(Ast+2,3);
				if (t.Substring(0,1).Equals("1")) this.checkManual.Checked=true;
				if (t.Substring(1,1).Equals("1")) this.checkMeterial.Checked=true;
				if (t.Substring(2,1).Equals("1")) this.checkMachine.Checked=true;
			}
			
			if (Cst>0&&Cen>0)
			{
				string t=this._instr.Substring(Cst+2,Cen-Cst-2);
				this.textMaterial.Text=t;
			}
			
			
			if (Bst>0&&Ben>0)
			{
				string t=this._instr.Substring(Bst+2,Ben-Bst-2);
				this.textManual.Text=t;
			}

			if (Dst>0&&Den>0)
			{
				string t=this._instr.Substring(Dst+2,Den-Dst-2);
				this.textMachine.Text=t;
			}

		}
	}
}
