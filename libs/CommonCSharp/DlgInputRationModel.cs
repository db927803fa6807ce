// Part of the maker's library "CommonCSharp", written for this build from its callers in
// 001_ZalbeRex (the ration-model prompt they open before choosing rations by model value).
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CommonCSharp
{
    /// <summary>
    /// Asks for the model value (型号) of a ration. The caller appends the model kind to
    /// labelCaption and puts the current value in txtModel.
    /// </summary>
    public class DlgInputRationModel : Form
    {
        public Label labelCaption;
        public TextBox txtModel;
        private Button btnOK;
        private Button btnCancel;

        public DlgInputRationModel()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.labelCaption = new Label();
            this.txtModel = new TextBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            //
            // labelCaption
            //
            this.labelCaption.AutoSize = true;
            this.labelCaption.Location = new Point(12, 15);
            this.labelCaption.Name = "labelCaption";
            this.labelCaption.Text = "请输入";
            //
            // txtModel
            //
            this.txtModel.Location = new Point(12, 40);
            this.txtModel.Name = "txtModel";
            this.txtModel.Size = new Size(250, 21);
            this.txtModel.TabIndex = 0;
            //
            // btnOK
            //
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Location = new Point(106, 75);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "确定";
            //
            // btnCancel
            //
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(187, 75);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "取消";
            //
            // DlgInputRationModel
            //
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(276, 110);
            this.Controls.Add(this.labelCaption);
            this.Controls.Add(this.txtModel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DlgInputRationModel";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "输入型号";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// The entered model value; NaN when the dialog was not confirmed or the text is no
        /// number.
        /// </summary>
        public double Model
        {
            get
            {
                if (this.DialogResult != DialogResult.OK)
                    return double.NaN;
                return Function.ToDouble(txtModel.Text, double.NaN);
            }
        }
    }
}
