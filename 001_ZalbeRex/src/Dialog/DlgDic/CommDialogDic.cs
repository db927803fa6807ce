/*
 * A modal dialog that edits a small lookup table whose table name and id, name and order columns
 * are passed in, and returns the id of the chosen row. Each add, delete, rename or reorder runs
 * its SQL through the module at once. It then re-runs RefreshData, rebinds the grid and reapplies
 * the column widths. Those widths assume the query's three columns (id, order, name) sit at grid
 * columns 1–3, after header column 0. The enabled state of the move buttons is recomputed on every
 * application idle event.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using System.Data;
using ZalbeRex.Function;

namespace ZalbeRex.Dialog.DlgDic
{
    public class CommDialogDic : BaseForm
    {
        private BaseGrid c1FlexGrid;
        private Label label1;
        private Button buttonNew;
        private Button buttonDelete;
        private Button buttonCancel;
        private Button buttonOK;
        private Button buttonMoveup;
        private Button buttonMoveDown;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #region 自己定义的变量
        /// <summary>
        /// Runs every query and statement of the dialog; set by ShowDialog before any data is
        /// loaded.
        /// </summary>
        private PrjModule module = null;
        /// <summary>
        /// Table and column names are pasted straight into the SQL text by string.Format, so they
        /// must be valid identifiers as given.
        /// </summary>
        private string dicTableName = "";
        private string IdName = "";
        private string keyName = "";
        /// <summary>
        /// Name of the ordering column; this default is kept only when ShowDialog receives a null
        /// or empty value.
        /// </summary>
        private string smallOrder = "''";
        #endregion

        #region 构造函数和释放函数

        public CommDialogDic()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            this.c1FlexGrid.SelectionMode = SelectionModeEnum.RowRange;
            // Application.Idle is static, so the subscription outlives the form unless removed in
            // Dispose.
            Application.Idle += new EventHandler(Application_Idle);

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removing a new delegate works because delegates compare by target and method.
                // Without this, the static event would keep the form alive and keep calling the
                // handler after disposal.
                Application.Idle -= new EventHandler(Application_Idle);
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new
               System.Resources.ResourceManager(typeof(CommDialogDic));
            this.c1FlexGrid = new BaseGrid();
            this.label1 = new Label();
            this.buttonNew = new Button();
            this.buttonDelete = new Button();
            this.buttonCancel = new Button();
            this.buttonOK = new Button();
            this.buttonMoveup = new Button();
            this.buttonMoveDown = new Button();
            ((System.ComponentModel.ISupportInitialize)(this.c1FlexGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // c1FlexGrid
            // 
            this.c1FlexGrid.ColumnInfo = "1,1,0,0,0,0,Columns:0{Width:16;AllowResizing:False;}\t";
            this.c1FlexGrid.ExtendLastCol = true;
            this.c1FlexGrid.GridCaption = "";
            this.c1FlexGrid.GridName = "";
            this.c1FlexGrid.isFresh = false;
            this.c1FlexGrid.Location = new System.Drawing.Point(8, 32);
            this.c1FlexGrid.Name = "c1FlexGrid";
            this.c1FlexGrid.ParentGrid = null;
            this.c1FlexGrid.PrimaryKeyName = "";
            this.c1FlexGrid.Rows.Count = 2;
            this.c1FlexGrid.Rows.DefaultSize = 18;
            this.c1FlexGrid.Size = new System.Drawing.Size(360, 232);
            this.c1FlexGrid.TabIndex = 0;

            this.c1FlexGrid.UIElement = null;
            this.c1FlexGrid.UserData = null;
            this.c1FlexGrid.UserData2 = null;
            this.c1FlexGrid.UserData3 = null;
            this.c1FlexGrid.UserData4 = null;
            this.c1FlexGrid.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.c1FlexGrid_AfterEdit);
            // 
            // label1
            // 
            this.label1.FlatStyle = FlatStyle.System;
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(352, 23);
            this.label1.TabIndex = 1;
            this.label1.Text = "工程类别列表：";
            // 
            // buttonNew
            // 
            this.buttonNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonNew.FlatStyle = FlatStyle.System;
            this.buttonNew.Location = new System.Drawing.Point(392, 32);
            this.buttonNew.Name = "buttonNew";
            this.buttonNew.TabIndex = 2;
            this.buttonNew.Text = "新建";
            this.buttonNew.Click += new System.EventHandler(this.buttonNew_Click);
            // 
            // buttonDelete
            // 
            this.buttonDelete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonDelete.FlatStyle = FlatStyle.System;
            this.buttonDelete.Location = new System.Drawing.Point(392, 69);
            this.buttonDelete.Name = "buttonDelete";
            this.buttonDelete.TabIndex = 3;
            this.buttonDelete.Text = "删除";
            this.buttonDelete.Click += new System.EventHandler(this.buttonDelete_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.FlatStyle = FlatStyle.System;
            this.buttonCancel.Location = new System.Drawing.Point(392, 192);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.TabIndex = 5;
            this.buttonCancel.Text = "取消";
            // 
            // buttonOK
            // 
            this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonOK.FlatStyle = FlatStyle.System;
            this.buttonOK.Location = new System.Drawing.Point(392, 232);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.TabIndex = 6;
            this.buttonOK.Text = "确定";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonMoveup
            // 
            this.buttonMoveup.FlatStyle = FlatStyle.System;
            this.buttonMoveup.Location = new System.Drawing.Point(392, 106);
            this.buttonMoveup.Name = "buttonMoveup";
            this.buttonMoveup.TabIndex = 7;
            this.buttonMoveup.Text = "上   移";
            this.buttonMoveup.Click += new System.EventHandler(this.buttonMoveUP_Click);
            // 
            // buttonMoveDown
            // 
            this.buttonMoveDown.FlatStyle = FlatStyle.System;
            this.buttonMoveDown.Location = new System.Drawing.Point(392, 143);
            this.buttonMoveDown.Name = "buttonMoveDown";
            this.buttonMoveDown.TabIndex = 8;
            this.buttonMoveDown.Text = "下   移";
            this.buttonMoveDown.Click += new System.EventHandler(this.buttonMoveDown_Click);
            // 
            // CommDialogDic
            // 
            this.AcceptButton = this.buttonOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(474, 278);
            this.Controls.Add(this.buttonMoveDown);
            this.Controls.Add(this.buttonMoveup);
            this.Controls.Add(this.c1FlexGrid);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonDelete);
            this.Controls.Add(this.buttonNew);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CommDialogDic";
            this.ShowInTaskbar = false;
            this.Text = "工程类别设置";
            ((System.ComponentModel.ISupportInitialize)(this.c1FlexGrid)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        #region 自定义的函数
        /// <summary>
        /// Builds, loads and shows the dialog modally, then disposes it. retureValue is written
        /// only when the dialog closes with OK on a non-fixed row; otherwise the caller's value is
        /// left unchanged.
        /// </summary>
        public static void ShowDialog(PrjModule module, string dicTableName, string IdName, string keyName, string smallorder, ref object retureValue)
        {
            CommDialogDic dialog = new CommDialogDic();
            try
            {
                dialog.dicTableName = dicTableName;
                dialog.IdName = IdName;
                dialog.keyName = keyName;
                dialog.module = module;
                if (smallorder != null && smallorder.Length > 0)
                    dialog.smallOrder = smallorder;
                // If RefreshData fails it returns null, so the Tables access throws and ends in
                // the catch below; the dialog is still shown.
                DataSet ds = dialog.RefreshData();
                dialog.c1FlexGrid.BindData(ds.Tables[0]);
                // Column 0 is the narrow row header; the id and order columns are hidden with zero
                // width and only the name column is visible.
                dialog.c1FlexGrid.Cols[0].Width = 10;
                dialog.c1FlexGrid.Cols[1].Width = 0;
                dialog.c1FlexGrid.Cols[2].Width = 0;
                dialog.c1FlexGrid.Cols[3].Width = 300;

            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, dialog);
            }
            dialog.ShowDialog();
            if (dialog.DialogResult == DialogResult.OK && dialog.c1FlexGrid.Row >= dialog.c1FlexGrid.Rows.Fixed)
                retureValue = dialog.c1FlexGrid[dialog.c1FlexGrid.Row, IdName];
            dialog.Dispose();
        }
        private DataSet RefreshData()
        {
            string strSql;
            try
            {
                // Placeholders: {0} table, {1} id, {2} name, {3} order. With T, Id, Name, Sort
                // this selects Id, Sort and Name from T where Id>0, ordered by Sort. Rows with id
                // 0 or below never appear.
                strSql = "select {1},{3},{2} as 名称 from {0} where {1}>0 order by {3}";
                strSql = string.Format(strSql, dicTableName, IdName, keyName, smallOrder);
                DataSet einfo = module.ExecuteDataset(CommandType.Text, strSql);
                return einfo;
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, this);
            }
            return null;
        }
        private void buttonNew_Click(object sender, System.EventArgs e)
        {
            // Commits a pending cell edit first, which runs AfterEdit, so the reload below does
            // not discard the typed text.
            c1FlexGrid.FinishEditing();
            // Inserts one row with an empty name and order max+1; existing orders 1, 2, 5 give 6,
            // and an empty table gives 1 through isnull. The id column is not supplied.
            string strSql = "INSERT INTO {0} ({1}, {2}) SELECT TOP 1 '' AS {1},isnull(max({2}),0)+1 as {2} FROM {0}"
                ;
            strSql = string.Format(strSql, dicTableName, keyName, smallOrder);
            try
            {
                // Insert errors are ignored and the grid is reloaded anyway.
                module.ExecuteNonQuery(CommandType.Text, strSql);
            }
            catch (Exception)
            {
            }
            DataSet ds = RefreshData();
            c1FlexGrid.BindData(ds.Tables[0]);
            c1FlexGrid.Cols[0].Width = 10;
            c1FlexGrid.Cols[1].Width = 0;
            c1FlexGrid.Cols[2].Width = 0;
            c1FlexGrid.Cols[3].Width = 300;
        }

        private void buttonDelete_Click(object sender, System.EventArgs e)
        {
            c1FlexGrid.FinishEditing();
            int row = c1FlexGrid.Row;
            // Assumes a single fixed header row; row 0 or a row past the end does nothing.
            if (row < 1 || row >= c1FlexGrid.Rows.Count)
                return;
            object id = c1FlexGrid[row, IdName];
            string strSql = "delete {0} where {1}={2}";
            // The id value is formatted into the statement through its ToString text.
            strSql = string.Format(strSql, dicTableName, IdName, id);
            module.ExecuteNonQuery(CommandType.Text, strSql);
            DataSet ds = RefreshData();
            c1FlexGrid.BindData(ds.Tables[0]);
            c1FlexGrid.Cols[0].Width = 10;
            c1FlexGrid.Cols[1].Width = 0;
            c1FlexGrid.Cols[2].Width = 0;
            c1FlexGrid.Cols[3].Width = 300;
        }

        private void buttonOK_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
        private void buttonMoveUP_Click(object sender, System.EventArgs e)
        {
            c1FlexGrid.FinishEditing();
            // Only selection validity is checked here; the first-row case relies on
            // Application_Idle having disabled the button.
            if (!c1FlexGrid.IsSelectionValid())
                return;
            // Swaps order values with the row above in one two-statement batch. If row 2 has order
            // 3 and row 1 has order 2, the current record gets 2 and the other gets 3.
            object smallOrderP = c1FlexGrid[c1FlexGrid.Row - 1, smallOrder];
            object smallOrderB = c1FlexGrid[c1FlexGrid.Row, smallOrder];
            object idP = c1FlexGrid[c1FlexGrid.Row - 1, IdName];
            object idB = c1FlexGrid[c1FlexGrid.Row, IdName];
            string strSql = "update {0} set {1}={2} where {3}={4};update {0} set {1}={5} where {3}={6}";
            strSql = string.Format(strSql, dicTableName, smallOrder, smallOrderP, IdName, idB, smallOrderB, idP);
            module.ExecuteNonQuery(CommandType.Text, strSql);
            DataSet ds = RefreshData();
            c1FlexGrid.BindData(ds.Tables[0]);
            c1FlexGrid.Cols[0].Width = 10;
            c1FlexGrid.Cols[1].Width = 0;
            c1FlexGrid.Cols[2].Width = 0;
            c1FlexGrid.Cols[3].Width = 300;
            // After the reload re-sorts the rows, the moved record is found again by id so the
            // selection follows it.
            c1FlexGrid.Row = c1FlexGrid.FindRow(idB, c1FlexGrid.Rows.Fixed, c1FlexGrid.Cols.Fixed + c1FlexGrid.Cols[IdName].DataIndex, true);
        }

        private void buttonMoveDown_Click(object sender, System.EventArgs e)
        {
            c1FlexGrid.FinishEditing();
            if (!c1FlexGrid.IsSelectionValid())
                return;
            // Mirror of the move-up swap, using the row below; the last-row case relies on
            // Application_Idle disabling the button.
            object smallOrderP = c1FlexGrid[c1FlexGrid.Row + 1, smallOrder];
            object smallOrderB = c1FlexGrid[c1FlexGrid.Row, smallOrder];
            object idP = c1FlexGrid[c1FlexGrid.Row + 1, IdName];
            object idB = c1FlexGrid[c1FlexGrid.Row, IdName];
            string strSql = "update {0} set {1}={2} where {3}={4};update {0} set {1}={5} where {3}={6}";
            strSql = string.Format(strSql, dicTableName, smallOrder, smallOrderP, IdName, idB, smallOrderB, idP);
            module.ExecuteNonQuery(CommandType.Text, strSql);
            DataSet ds = RefreshData();
            c1FlexGrid.BindData(ds.Tables[0]);
            c1FlexGrid.Cols[0].Width = 10;
            c1FlexGrid.Cols[1].Width = 0;
            c1FlexGrid.Cols[2].Width = 0;
            c1FlexGrid.Cols[3].Width = 300;
            c1FlexGrid.Row = c1FlexGrid.FindRow(idB, c1FlexGrid.Rows.Fixed, c1FlexGrid.Cols.Fixed + c1FlexGrid.Cols[IdName].DataIndex, true);
        }
        private void Application_Idle(object sender, EventArgs e)
        {
            // Both buttons are disabled when there are no data rows or the selection is invalid.
            // Up is off at the first data row and down at the last row.
            if (!c1FlexGrid.IsSelectionValid() || c1FlexGrid.Rows.Count <= c1FlexGrid.Rows.Fixed)
            {
                this.buttonMoveup.Enabled = false;
                this.buttonMoveDown.Enabled = false;
            }
            else
            {
                bool moveup = true;
                bool moveDown = true;
                if (this.c1FlexGrid.Row <= this.c1FlexGrid.Rows.Fixed)
                    moveup = false;
                if (this.c1FlexGrid.Row >= this.c1FlexGrid.Rows.Count - 1)
                    moveDown = false;
                this.buttonMoveup.Enabled = moveup;
                this.buttonMoveDown.Enabled = moveDown;
            }
        }

        /// <summary>
        /// 编辑结束后更新对应的值.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void c1FlexGrid_AfterEdit(object sender, RowColEventArgs e)
        {
            string strValue = "update {0} set {1}='{2}' where {3}={4}";
            // Reads the name from grid column 3, the visible one, whichever cell raised the event.
            string str = this.c1FlexGrid[e.Row, 3] == null ? "" : this.c1FlexGrid[e.Row, 3].ToString().Trim();
            // Case-sensitive replacements turn m2/M2 into ㎡ and m3/M3 into m³, including inside
            // longer words.
            str = str.Replace("m2", "㎡").Replace("M2", "㎡").Replace("m3", "m³").Replace("M3", "m³");
            // Doubles single quotes for the SQL literal, so "5 m2 it's" is stored as 5 ㎡ it''s in
            // the statement text.
            strValue = string.Format(strValue, this.dicTableName, this.keyName, str.Replace("'", "''"), this.IdName, this.c1FlexGrid[e.Row, this.IdName]);
            this.module.ExecuteNonQuery(CommandType.Text, strValue);
            DataSet ds = RefreshData();
            c1FlexGrid.BindData(ds.Tables[0]);
            c1FlexGrid.Cols[0].Width = 10;
            c1FlexGrid.Cols[1].Width = 0;
            c1FlexGrid.Cols[2].Width = 0;
            c1FlexGrid.Cols[3].Width = 300;
        }
        #endregion
    }
}
