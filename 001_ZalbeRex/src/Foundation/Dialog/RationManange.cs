/*
 * A dialog that lists rations in a grid and runs in one of two modes, chosen in the constructor.
 * In pick mode the user selects a row with Open or a double-click, and the dialog stores that
 * row's sort value and name and sets isOpen before closing. In manage mode the grid is editable,
 * and Move Up and Move Down swap the sort-index cells of two neighbouring rows and reload the
 * grid. Setting TheModule loads the data and hooks the double-click and Application.Idle handlers,
 * so it must be set before the dialog is shown.
 */
namespace ZalbeRex.Foundation.Dialog {
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using UI;

    public class RationManange : BaseForm {
        internal System.Windows.Forms.Button ButtonOpen;
        internal System.Windows.Forms.Button ButtonExit;
        internal System.Windows.Forms.Button ButtonDelete;
        internal System.Windows.Forms.Button ButtonMoveDown;
        internal System.Windows.Forms.Button ButtonMoveUp;
        internal BaseGrid m_Grid;
        private System.ComponentModel.Container components = null;
        private PrjModuleFoundation _TheModule;
        /// <summary>
        /// Result fields the caller reads after the dialog closes. Only ButtonOpen_Click changes
        /// them, so closing any other way leaves isOpen false and the defaults in place.
        /// </summary>
        public int RationSort = 500;
        public string RationName = "";
        public bool isOpen = false;
        /// <summary>
        /// True for pick mode. False for manage mode, where the grid is editable and the reorder
        /// and delete buttons are shown.
        /// </summary>
        private bool m_WorkOnOpen = true;

        public RationManange(bool WorkOnOpen) {
            InitializeComponent();
            m_WorkOnOpen = WorkOnOpen;
        }

        protected override void Dispose(bool disposing) {
            if(disposing) {
                // Application.Idle is a static event that keeps a reference to this form.
                // Unsubscribing stops UpdateButtons from running against a disposed form.
                System.Windows.Forms.Application.Idle -= new System.EventHandler(Application_Idle);
                if(components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ZalbeRex.Foundation.Dialog.RationManange));
            this.ButtonOpen = new System.Windows.Forms.Button();
            this.ButtonExit = new System.Windows.Forms.Button();
            this.ButtonDelete = new System.Windows.Forms.Button();
            this.ButtonMoveDown = new System.Windows.Forms.Button();
            this.ButtonMoveUp = new System.Windows.Forms.Button();
            this.m_Grid = new ZalbeRex.BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).BeginInit();
            this.SuspendLayout();
            // 
            // ButtonOpen
            // 
            this.ButtonOpen.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.ButtonOpen.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonOpen.Location = new System.Drawing.Point(520, 256);
            this.ButtonOpen.Name = "ButtonOpen";
            this.ButtonOpen.TabIndex = 11;
            this.ButtonOpen.Text = "打开(&O)";
            this.ButtonOpen.Click += new System.EventHandler(this.ButtonOpen_Click);
            // 
            // ButtonExit
            // 
            this.ButtonExit.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.ButtonExit.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.ButtonExit.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonExit.Location = new System.Drawing.Point(520, 304);
            this.ButtonExit.Name = "ButtonExit";
            this.ButtonExit.TabIndex = 10;
            this.ButtonExit.Text = "关闭(&C)";
            this.ButtonExit.Click += new System.EventHandler(this.ButtonExit_Click);
            // 
            // ButtonDelete
            // 
            this.ButtonDelete.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonDelete.Location = new System.Drawing.Point(520, 208);
            this.ButtonDelete.Name = "ButtonDelete";
            this.ButtonDelete.TabIndex = 9;
            this.ButtonDelete.Text = "删除(&X)";
            // 
            // ButtonMoveDown
            // 
            this.ButtonMoveDown.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.ButtonMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonMoveDown.Location = new System.Drawing.Point(520, 160);
            this.ButtonMoveDown.Name = "ButtonMoveDown";
            this.ButtonMoveDown.TabIndex = 8;
            this.ButtonMoveDown.Text = "下移(&D)";
            this.ButtonMoveDown.Click += new System.EventHandler(this.ButtonMoveDown_Click);
            // 
            // ButtonMoveUp
            // 
            this.ButtonMoveUp.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.ButtonMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonMoveUp.Location = new System.Drawing.Point(520, 112);
            this.ButtonMoveUp.Name = "ButtonMoveUp";
            this.ButtonMoveUp.TabIndex = 7;
            this.ButtonMoveUp.Text = "上移(&U)";
            this.ButtonMoveUp.Click += new System.EventHandler(this.ButtonMoveUp_Click);
            // 
            // m_Grid
            // 
            this.m_Grid.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right));
            this.m_Grid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;}\t";
            this.m_Grid.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_Grid.ExtendLastCol = true;
            this.m_Grid.GridCaption = "";
            this.m_Grid.GridName = "";
            this.m_Grid.isFresh = false;
            this.m_Grid.Location = new System.Drawing.Point(0, 0);
            this.m_Grid.Name = "m_Grid";
            this.m_Grid.ParentGrid = null;
            this.m_Grid.PrimaryKeyName = "";
            this.m_Grid.Rows.DefaultSize = 18;
            this.m_Grid.Size = new System.Drawing.Size(510, 350);
            this.m_Grid.TabIndex = 12;
            this.m_Grid.UIElement = null;
            this.m_Grid.UserData = null;
            this.m_Grid.UserData2 = null;
            this.m_Grid.UserData3 = null;
            this.m_Grid.UserData4 = null;
            // 
            // RationManange
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(600, 358);
            this.Controls.Add(this.m_Grid);
            this.Controls.Add(this.ButtonOpen);
            this.Controls.Add(this.ButtonExit);
            this.Controls.Add(this.ButtonDelete);
            this.Controls.Add(this.ButtonMoveDown);
            this.Controls.Add(this.ButtonMoveUp);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RationManange";
            this.ShowInTaskbar = false;
            this.Text = "定额列表";
            ((System.ComponentModel.ISupportInitialize)(this.m_Grid)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion


        private void SpecialInitial() {
            m_Grid.DoubleClick += new System.EventHandler(m_Grid_DoubleClick);
            System.Windows.Forms.Application.Idle += new System.EventHandler(Application_Idle);
        }


        private void ButtonOpen_Click(object sender,System.EventArgs e) {
            // Reads the selected row, with columns offset by ColFixed. The unboxing cast requires
            // the cell to hold a boxed int.
            RationSort = (int)m_Grid[m_Grid.Row, m_Grid.ColFixed+FPrjRationManageListCols.ColRationSort];
            RationName = m_Grid[m_Grid.Row, m_Grid.ColFixed+FPrjRationManageListCols.ColName].ToString();
            isOpen = true;
            this.Close();
        }


        private void ButtonExit_Click(object sender,System.EventArgs e) {
            this.Close();
        }


        /// <summary>
        /// Write-only. Each assignment calls SpecialInitial, which subscribes the handlers again,
        /// so it should be assigned once.
        /// </summary>
        public PrjModuleFoundation TheModule {
            set {
                //提供列定义
                FPrjRationManageAccess pa = new FPrjRationManageAccess();
                pa.TheModuleFoundation = value;
                m_Grid.InitialBaseGrid(null, pa);
                m_Grid.GridName = "平台_定额列表_m_Grid";
                m_Grid.UpdateData(true, null, null);
                // Cells can be edited only in manage mode.
                m_Grid.AllowEditing = !m_WorkOnOpen;
                //各个界面使用同一个数据访问类，因此必须在最后指定模块
                _TheModule = value;
                SpecialInitial();
            }
        }


        private void m_Grid_DoubleClick(object sender,System.EventArgs e) {
            // A double-click acts as Open only in pick mode and only when there is a valid
            // selection.
            if (m_WorkOnOpen) {
                if (m_Grid.IsSelectionValid())
                    ButtonOpen_Click(null, null);
            }
        }


        private void ButtonMoveUp_Click(object sender,System.EventArgs e){
            // Rows.Fixed is the index of the first data row, so that row cannot move up. For
            // example, with Fixed = 1 and Row = 1, nothing happens.
            if (m_Grid.Row > m_Grid.Rows.Fixed) {
                int CurRow =m_Grid.Row;
                object ObjCur = m_Grid[CurRow,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex];
                object ObjPre = m_Grid[CurRow-1,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex];
                // The sort-index values are swapped rather than the rows themselves. The reload
                // below re-sorts the grid by those values.
                m_Grid[CurRow,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex,true] = ObjPre;
                m_Grid[CurRow-1,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex,true] = ObjCur;

                //因为序号交换了，所以重新排序，否则在没有重新启动的情况下修改无法更新
                m_Grid.UpdateData(true, null, null);
                // After the reload the moved record sits one row higher. For example, row 3 with
                // index 7 and row 2 with index 5 swap values, the record is shown at row 2, and
                // that row is selected.
                m_Grid.Select(CurRow - 1, m_Grid.Cols.Fixed, CurRow - 1, m_Grid.Cols.Count - 1); //将当前行选中
            }
        }

        private void ButtonMoveDown_Click(object sender,System.EventArgs e){
            // The last data row cannot move down, and header rows are excluded by the Rows.Fixed
            // check.
            if (m_Grid.Row < m_Grid.Rows.Count-1 && m_Grid.Row >= m_Grid.Rows.Fixed) {
                int CurRow =m_Grid.Row;
                object ObjCur = m_Grid[CurRow,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex];
                object ObjNext = m_Grid[CurRow+1,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex];
                m_Grid[CurRow,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex,true] = ObjNext;
                m_Grid[CurRow+1,m_Grid.ColFixed+FPrjRationManageListCols.ColSortIndex,true] = ObjCur;

                //因为序号交换了，所以重新排序，否则在没有重新启动的情况下修改无法更新
                m_Grid.UpdateData(true, null, null);
                m_Grid.Select(CurRow + 1, m_Grid.Cols.Fixed, CurRow + 1, m_Grid.Cols.Count - 1); //将当前行选中
            }
        }


        /// <summary>
        /// Runs on every idle cycle. In pick mode it hides and disables the reorder and delete
        /// buttons. In manage mode it shows them and enables Up and Down by the row's position.
        /// Open is enabled only while the selection is valid.
        /// </summary>
        private void UpdateButtons(object sender,System.EventArgs e){
            if (m_Grid.IsSelectionValid()) {
                if (m_WorkOnOpen) {
                    ButtonMoveDown.Visible = false;
                    ButtonMoveUp.Visible = false;
                    ButtonDelete.Visible = false;
                    ButtonMoveDown.Enabled = false;
                    ButtonMoveUp.Enabled = false;
                    ButtonDelete.Enabled = false;
                    ButtonOpen.Enabled = true;
                }
                else {
                    ButtonMoveDown.Visible = true;
                    ButtonMoveUp.Visible = true;
                    ButtonDelete.Visible = true;
                    ButtonOpen.Enabled = true;
                    ButtonMoveDown.Enabled = m_Grid.Row < m_Grid.Rows.Count-1;
                    ButtonMoveUp.Enabled = m_Grid.Row > m_Grid.Rows.Fixed;
                    ButtonDelete.Enabled = true;
                }

                ButtonOpen.Enabled = true;
            }
            else {
                if (m_WorkOnOpen) {
                    ButtonMoveDown.Visible = false;
                    ButtonMoveUp.Visible = false;
                    ButtonDelete.Visible = false;
                    ButtonMoveDown.Enabled = false;
                    ButtonMoveUp.Enabled = false;
                    ButtonDelete.Enabled = false;
                    ButtonOpen.Enabled = false;
                }
                else {
                    // With no valid selection in manage mode, the move buttons stay enabled. The
                    // click handlers check the row bounds themselves.
                    ButtonMoveDown.Visible = true;
                    ButtonMoveUp.Visible = true;
                    ButtonDelete.Visible = true;
                    ButtonOpen.Enabled = false;
                    ButtonMoveDown.Enabled = true;
                    ButtonMoveUp.Enabled = true;
                    ButtonDelete.Enabled = true;
                }
            }
        }

		/// <summary>
		/// Idle fires whenever the message queue empties, so the button states follow the selection
		/// without handlers on each grid event.
		/// </summary>
		private void Application_Idle(object sender, System.EventArgs e) {
			UpdateButtons(null,null);
		}
		

    }
}
