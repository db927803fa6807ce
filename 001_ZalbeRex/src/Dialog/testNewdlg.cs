/*
 * Builds a fixed-size, non-resizable dialog with no minimize or maximize box: a group of
 * project-type radio buttons, a name text box, a list box, a check box, a read-only folder box and
 * four buttons. The constructor creates the controls through InitializeComponent, and Dispose
 * frees the designer container before the base form cleans up. No event handlers are attached
 * here.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
    /// <summary>
    /// Dialog for creating a new project.
    /// </summary>
    public class testNewdlg : BaseForm
    {
        /// <summary>
        /// Set as the form's CancelButton with DialogResult.Cancel, so pressing Escape or clicking
        /// it closes the dialog with Cancel.
        /// </summary>
        internal System.Windows.Forms.Button ButtonCancel;
        /// <summary>
        /// Set as the AcceptButton, so Enter clicks it, but it sets no DialogResult itself.
        /// </summary>
        internal System.Windows.Forms.Button ButtonOk;

        internal System.Windows.Forms.Button btnShowOther;
        internal System.Windows.Forms.Label LabelRation;
        internal System.Windows.Forms.Label LabelName;
        int m_RationId;
        internal System.Windows.Forms.TextBox TPrjName;
        string m_PrjName;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton radioButtonSD;
        private System.Windows.Forms.RadioButton radioButtonGS;
        /// <summary>
        /// Starts hidden. It shares groupBox1 with the other two radio buttons, so only one of the
        /// three can be checked.
        /// </summary>
        private System.Windows.Forms.RadioButton radioButtonSJ;
        private System.Windows.Forms.ListBox CoboRationSort;
        internal System.Windows.Forms.Label label1;
        /// <summary>
        /// Read-only, so the user cannot type a path into it.
        /// </summary>
        internal System.Windows.Forms.TextBox ItemFolder;
        internal System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox ckb2014;
        internal System.Windows.Forms.Button btnSetItemFolder;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public testNewdlg()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The designer container is released only when disposing is true; the finalizer path
            // must not touch other managed objects.
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            // Base cleanup runs last, on both the dispose and finalizer paths.
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(testNewdlg));
            this.ButtonCancel = new System.Windows.Forms.Button();
            this.ButtonOk = new System.Windows.Forms.Button();
            this.btnShowOther = new System.Windows.Forms.Button();
            this.TPrjName = new System.Windows.Forms.TextBox();
            this.LabelRation = new System.Windows.Forms.Label();
            this.LabelName = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.radioButtonGS = new System.Windows.Forms.RadioButton();
            this.radioButtonSD = new System.Windows.Forms.RadioButton();
            this.radioButtonSJ = new System.Windows.Forms.RadioButton();
            this.CoboRationSort = new System.Windows.Forms.ListBox();
            this.ckb2014 = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.ItemFolder = new System.Windows.Forms.TextBox();
            this.btnSetItemFolder = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ButtonCancel
            // 
            this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonCancel.Location = new System.Drawing.Point(256, 280);
            this.ButtonCancel.Name = "ButtonCancel";
            this.ButtonCancel.Size = new System.Drawing.Size(96, 23);
            this.ButtonCancel.TabIndex = 13;
            this.ButtonCancel.Text = "取消(&C)";
            // 
            // ButtonOk
            // 
            this.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonOk.Location = new System.Drawing.Point(152, 280);
            this.ButtonOk.Name = "ButtonOk";
            this.ButtonOk.Size = new System.Drawing.Size(96, 23);
            this.ButtonOk.TabIndex = 12;
            this.ButtonOk.Text = "确定(&O)";
            // 
            // btnShowOther
            // 
            this.btnShowOther.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnShowOther.Location = new System.Drawing.Point(360, 280);
            this.btnShowOther.Name = "btnShowOther";
            this.btnShowOther.Size = new System.Drawing.Size(120, 22);
            this.btnShowOther.TabIndex = 13;
            this.btnShowOther.Text = "下载安装其它定额";
            // 
            // TPrjName
            // 
            this.TPrjName.Location = new System.Drawing.Point(96, 88);
            this.TPrjName.Name = "TPrjName";
            this.TPrjName.Size = new System.Drawing.Size(384, 21);
            this.TPrjName.TabIndex = 10;
            this.TPrjName.Text = "";
            // 
            // LabelRation
            // 
            this.LabelRation.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LabelRation.Location = new System.Drawing.Point(24, 120);
            this.LabelRation.Name = "LabelRation";
            this.LabelRation.Size = new System.Drawing.Size(55, 13);
            this.LabelRation.TabIndex = 8;
            this.LabelRation.Text = "定额版本:";
            // 
            // LabelName
            // 
            this.LabelName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LabelName.Location = new System.Drawing.Point(24, 88);
            this.LabelName.Name = "LabelName";
            this.LabelName.Size = new System.Drawing.Size(55, 14);
            this.LabelName.TabIndex = 9;
            this.LabelName.Text = "项目名称:";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.radioButtonGS);
            this.groupBox1.Controls.Add(this.radioButtonSD);
            this.groupBox1.Controls.Add(this.radioButtonSJ);
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.Location = new System.Drawing.Point(24, 16);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(456, 56);
            this.groupBox1.TabIndex = 14;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "项目类型";
            // 
            // radioButtonGS
            // 
            this.radioButtonGS.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGS.Location = new System.Drawing.Point(16, 24);
            this.radioButtonGS.Name = "radioButtonGS";
            this.radioButtonGS.Size = new System.Drawing.Size(123, 24);
            this.radioButtonGS.TabIndex = 1;
            this.radioButtonGS.Text = "水利概算";
            // 
            // radioButtonSD
            // 
            this.radioButtonSD.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonSD.Location = new System.Drawing.Point(140, 24);
            this.radioButtonSD.Name = "radioButtonSD";
            this.radioButtonSD.Size = new System.Drawing.Size(123, 24);
            this.radioButtonSD.TabIndex = 0;
            this.radioButtonSD.Text = "水电概算";
            // 
            // radioButtonSJ
            // 
            this.radioButtonSJ.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonSJ.Location = new System.Drawing.Point(264, 24);
            this.radioButtonSJ.Name = "radioButtonSJ";
            this.radioButtonSJ.Size = new System.Drawing.Size(136, 24);
            this.radioButtonSJ.TabIndex = 15;
            this.radioButtonSJ.Text = "水电报价";
            this.radioButtonSJ.Visible = false;
            // 
            // CoboRationSort
            // 
            this.CoboRationSort.ItemHeight = 12;
            this.CoboRationSort.Location = new System.Drawing.Point(96, 120);
            this.CoboRationSort.Name = "CoboRationSort";
            this.CoboRationSort.Size = new System.Drawing.Size(384, 88);
            this.CoboRationSort.TabIndex = 15;
            // 
            // ckb2014
            // 
            this.ckb2014.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ckb2014.Location = new System.Drawing.Point(96, 216);
            this.ckb2014.Name = "ckb2014";
            this.ckb2014.Size = new System.Drawing.Size(184, 24);
            this.ckb2014.TabIndex = 19;
            this.ckb2014.Text = "采用水利2014年编制办法";
            // 
            // label1
            // 
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Location = new System.Drawing.Point(24, 256);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(55, 14);
            this.label1.TabIndex = 16;
            this.label1.Text = "项目目录:";
            // 
            // label2
            // 
            this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label2.Location = new System.Drawing.Point(24, 224);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(55, 14);
            this.label2.TabIndex = 16;
            this.label2.Text = "编制办法:";
            // 
            // ItemFolder
            // 
            this.ItemFolder.Location = new System.Drawing.Point(96, 248);
            this.ItemFolder.Name = "ItemFolder";
            this.ItemFolder.ReadOnly = true;
            this.ItemFolder.Size = new System.Drawing.Size(288, 21);
            this.ItemFolder.TabIndex = 17;
            this.ItemFolder.Text = "";
            // 
            // btnSetItemFolder
            // 
            this.btnSetItemFolder.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSetItemFolder.Location = new System.Drawing.Point(392, 248);
            this.btnSetItemFolder.Name = "btnSetItemFolder";
            this.btnSetItemFolder.Size = new System.Drawing.Size(88, 23);
            this.btnSetItemFolder.TabIndex = 18;
            this.btnSetItemFolder.Text = "设置(&S)";
            // 
            // testNewdlg
            // 
            this.AcceptButton = this.ButtonOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.ButtonCancel;
            this.ClientSize = new System.Drawing.Size(498, 320);
            this.Controls.Add(this.ckb2014);
            this.Controls.Add(this.btnShowOther);
            this.Controls.Add(this.btnSetItemFolder);
            this.Controls.Add(this.ItemFolder);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.CoboRationSort);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.ButtonCancel);
            this.Controls.Add(this.ButtonOk);
            this.Controls.Add(this.TPrjName);
            this.Controls.Add(this.LabelRation);
            this.Controls.Add(this.LabelName);
            this.Controls.Add(this.label2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "testNewdlg";
            this.ShowInTaskbar = false;
            this.Text = "建立新项目";
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

    }
}
