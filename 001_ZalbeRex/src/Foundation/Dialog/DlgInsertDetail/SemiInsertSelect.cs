/*
 * Page hosting the semi-finished price grid; FilterGrid narrows the rows shown by assigning a
 * RowFilter to the default view of the grid's DataTable. Search text becomes a LIKE clause over
 * gljcode, Name and Spell, and ShowBig0 adds a Price above zero condition. The grid must already
 * be bound to a DataTable.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using ZalbeRex.Dialog.DlgInsertDetail;

namespace ZalbeRex.Foundation.Dialog.DlgInsertDetail
{
    /// <summary>
    /// SemiInsertSelect 的摘要说明。
    /// </summary>
    public class SemiInsertSelect : PageBaseWithFilter
    {
        BaseGrid m_SemiInsertGrid;
        public BaseGrid SemiInsertGrid
        {
            get { return m_SemiInsertGrid; }
        }

        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Keyword clause buffer, emptied at the start of each FilterGrid call.
        /// </summary>
        StringBuilder m_Filter = new StringBuilder();

        public SemiInsertSelect()
        {
            // 该调用是 Windows.Forms 窗体设计器所必需的。
            InitializeComponent();
        }

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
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

        #region 组件设计器生成的代码
        /// <summary>
        /// 设计器支持所需的方法 - 不要使用代码编辑器修改
        /// 此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.m_SemiInsertGrid = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_SemiInsertGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // m_SemiInsertGrid
            // 
            this.m_SemiInsertGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_SemiInsertGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_SemiInsertGrid.ExtendLastCol = true;
            this.m_SemiInsertGrid.GridCaption = "";
            this.m_SemiInsertGrid.GridName = "GRIDSTATUS_插入定额_中间单价";
            this.m_SemiInsertGrid.isFresh = false;
            this.m_SemiInsertGrid.Location = new System.Drawing.Point(0, 0);
            this.m_SemiInsertGrid.Name = "m_SemiInsertGrid";
            this.m_SemiInsertGrid.ParentGrid = null;
            this.m_SemiInsertGrid.PrimaryKeyName = "";
            this.m_SemiInsertGrid.Rows.DefaultSize = 18;
            this.m_SemiInsertGrid.ShowCursor = true;
            this.m_SemiInsertGrid.Size = new System.Drawing.Size(712, 464);
            this.m_SemiInsertGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;" +
                "ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;" +
                "ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{" +
                "BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{" +
                "BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\t";
            this.m_SemiInsertGrid.TabIndex = 0;
            this.m_SemiInsertGrid.UIElement = null;
            this.m_SemiInsertGrid.UserData = null;
            this.m_SemiInsertGrid.UserData2 = null;
            this.m_SemiInsertGrid.UserData3 = null;
            this.m_SemiInsertGrid.UserData4 = null;
            // 
            // SemiInsertSelect
            // 
            this.Controls.Add(this.m_SemiInsertGrid);
            this.Name = "MachineSelect";
            this.Size = new System.Drawing.Size(712, 464);
            ((System.ComponentModel.ISupportInitialize)(this.m_SemiInsertGrid)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
        {
            base.FilterGrid(keyWord, ShowBig0, SoSoFind);

            // Checks the grid through its public property; when no grid exists the filter is left
            // as it was.
            if (SemiInsertGrid == null)
            {
                return;
            }
            string filter_Price = "(Price>0) ";
            m_Filter.Length = 0;

            if (keyWord.Trim().Length > 0)
            {
                string tmp = keyWord.Trim();
                tmp = tmp.Replace("%", "").Replace("'", "");
                // Escape [ before *, or the [*] inserted for an asterisk would be rewritten.
                // Example: "x*" with SoSoFind true becomes %x[*]%.
                tmp = tmp.Replace("[", "[[]").Replace("*", "[*]");
                if (SoSoFind) tmp = "%" + tmp + "%";
                m_Filter.Append(" ( gljcode LIKE '" + tmp + "' OR Name LIKE '" + tmp + "' OR Spell LIKE '" + tmp + "')");
            }
            DataTable dt = (DataTable)SemiInsertGrid.DataSource;
            // With ShowBig0 the view needs a Price column and keeps only rows with Price above 0,
            // ANDed with any keyword clause; otherwise the keyword clause alone, or an empty
            // string showing all rows.
            if (ShowBig0)
            {
                if (m_Filter.Length > 0)
                {
                    dt.DefaultView.RowFilter = filter_Price + " AND " + m_Filter.ToString();
                }
                else
                {
                    dt.DefaultView.RowFilter = filter_Price;
                }
            }
            else
            {
                dt.DefaultView.RowFilter = m_Filter.ToString();
            }
        }
    }
}
