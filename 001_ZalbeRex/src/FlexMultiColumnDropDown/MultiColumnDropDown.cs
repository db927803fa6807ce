using System;
using System.ComponentModel;
using System.Data;
using System.Linq;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Drawing;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.FlexMultiColumnDropDown
{
    /// <summary>
    /// Borderless list opened at a grid cell. It preselects the first row whose _colID text equals
    /// the cell's display text. The chosen row is reported through TheWhenClosed and read back from
    /// grid.
    /// </summary>
    public class MultiColumnDropDown : Form
    {
        private int _row = 0;
        private int _col = 0;
        private int _colID = 0;
        private int _LoacationCol = 0;
        private BaseGrid _ctl;
        private BaseGrid _flex;
        private Row _grid;
        // WhenClosed stands in namespace ZalbeRex.FlexMultiColumnDropDown (EnumTreeOperate.cs), the
        // type the callers create; this copy stays out of the build.
#if MULTICOLUMNDROPDOWN_NESTED_WHENCLOSED
        public delegate void WhenClosed(object pars, MultiColumnDropDown dUI);
#endif
        public WhenClosed TheWhenClosed;
        public object ReservePar = null;

        internal MultiColumnDropDown(BaseGrid grid, DataTable dt, int row, int LoacationCol,int col,int colID, int maxRows)
        {


            _ctl = grid;
            _row = row;
            _col = col;
            _colID = colID;
            _LoacationCol = LoacationCol;

            _flex = new BaseGrid();
            _flex.BeginInit();
            _flex.Dock = DockStyle.Fill;
            _flex.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            _flex.SelectionMode = SelectionModeEnum.Row;
            _flex.FocusRect = FocusRectEnum.None;
            _flex.AllowEditing = false;
            _flex.AutoSearch = AutoSearchEnum.FromCursor;
            _flex.Rows.Count = dt.Rows.Count;
            _flex.Cols.Fixed = 0;
            _flex.KeyActionTab = KeyActionEnum.MoveDown;
            _flex.TabIndex = 0;
            _flex.Font = grid.Font;
            _flex.Styles = grid.Styles;
            _flex.EndInit();
            this.Controls.Add(_flex);
            this.FormBorderStyle = FormBorderStyle.None;
            this.StartPosition = FormStartPosition.Manual;

            // The position comes from LoacationCol, but the value to match comes from col, so the
            // list can sit under a different column from the one compared.
            Rectangle cellRect = grid.GetCellRect(_row, _LoacationCol, true);
            cellRect = grid.RectangleToScreen(cellRect);

            // fill dropdown & size list appropriately
                _flex.DataSource = dt;
            _flex.AutoSizeCols(4);
            int width = _flex.Cols[0].Width;
            int height = Math.Min(maxRows, _flex.Rows.Count);
            int colCount = _flex.Cols.Count;
            // Spans all columns minus column 0, which is hidden next. For example, a last Right of
            // 300 with column 0 at 40 gives 300 + 2 - 40 = 262.
            int msgWidth = _flex.Cols[colCount - 1].Right + 2 - width;
            int msgHeight = height * _flex.Rows.DefaultSize + 2;
            _flex.Cols[0].Width = 0;
            // With 8 visible rows of 20 px this is 160. The list opens below the cell if it ends
            // above the primary screen's height, otherwise above the cell.
            int YYYY = height * _flex.Rows[0].HeightDisplay; 
            if (cellRect.Bottom + YYYY < Screen.PrimaryScreen.Bounds.Height)
            {
                this.Location = new Point(cellRect.Left, cellRect.Bottom);
            }
            else
            {
                this.Location = new Point(cellRect.Left, cellRect.Top - YYYY - 2);
            }
            // Room for a scrollbar is added only when maxRows cuts the list short.
            if (height < _flex.Rows.Count) msgWidth += SystemInformation.VerticalScrollBarWidth;
            this.ClientSize = new Size( msgWidth, msgHeight);
            _flex.Row = -1;
            string dispVal = grid.GetDataDisplay(_row, _col);
            // The search stops at the first match. With no match, Row stays -1, so accepting
            // reports nothing.
            for (int r = 1; r < _flex.Rows.Count && _flex.Row < 0; r++)
                if (_flex.GetDataDisplay(r, _colID) == dispVal)
                    _flex.Row = r;

            // activate
            this.Deactivate += new EventHandler(_flex_Click);
            _flex.Click += new EventHandler(_flex_Click);
            _flex.KeyDown += new KeyEventHandler(_flex_KeyDown);
        }
        
        // click/Enter/Tab/Left/Right accepts current selection
        void _flex_Click(object sender, EventArgs e)
        {
           
            // This also runs on Deactivate, so clicking away commits the highlighted row instead
            // of discarding it.
            Accept();
        }
        // escape closes without a selection
        void _flex_KeyDown(object sender, KeyEventArgs e)
        {
          
            switch (e.KeyCode)
            {
                case Keys.Down:
                    if (_flex.Row < 0 && _flex.Rows.Count > 1)
                        _flex.Row = 0;
                    break;
                case Keys.Right:
                case Keys.Left:
                case Keys.Tab:
                case Keys.Enter:
                    e.Handled = true;
                    Accept();
                    break; 
                case Keys.Escape:
                    e.Handled = true;
                    // Clearing Row first means any Accept reached afterwards, for example through
                    // Deactivate, reports nothing.
                    _flex.Row = -1;
                    this.Close();
                    break;
            }
        }

        // commit changes, end editing
        void Accept()
        {
            if (_flex.Row > -1)
            {
                // This takes RowSel, the selection end, rather than Row.
                _grid = _flex.Rows[_flex.RowSel]; 
                // The callback runs before Close, while the form is still open, so grid can be
                // read from the dUI argument.
                if (this.TheWhenClosed != null)
                    this.TheWhenClosed(ReservePar, this);
            }
            Close();
        }

        #region Designer

        private void InitializeComponent()
        {
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(350, 286);
            this.Name = "MultiColumnDropDown";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.MultiColumnDropDown_Load);

        }

        private void MultiColumnDropDown_Load(object sender, EventArgs e)
        {

        }
        public Row grid
        {
            get
            {
                return _grid;
            }
        }
        #endregion
    }
}
