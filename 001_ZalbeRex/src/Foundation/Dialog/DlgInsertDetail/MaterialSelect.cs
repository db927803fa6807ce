/*
 * Page with the material list grid; FilterGrid narrows which rows the grid shows by rewriting the
 * RowFilter on its DataTable's default view. The search text becomes a LIKE condition over
 * GljCode, Name and Spell, and ShowBig0 adds a Price above zero condition. DataSource must already
 * be a DataTable when FilterGrid runs.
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
    /// MaterialSelect 的摘要说明。
    /// </summary>
    public class MaterialSelect : PageBaseWithFilter
    {
        BaseGrid m_MaterialGrid;
        public BaseGrid MaterialGrid
        {
            get { return m_MaterialGrid; }
        }

        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Holds only the keyword clause; it is reset to zero length before each rebuild.
        /// </summary>
        StringBuilder m_Filter = new StringBuilder();

        public MaterialSelect()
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
            this.m_MaterialGrid = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_MaterialGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // m_MaterialGrid
            // 
            this.m_MaterialGrid.AutoResize = false;
            this.m_MaterialGrid.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_MaterialGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_MaterialGrid.ExtendLastCol = true;
            this.m_MaterialGrid.GridCaption = "";
            this.m_MaterialGrid.GridName = "GRIDSTATUS_插入定额_材料";
            this.m_MaterialGrid.Location = new System.Drawing.Point(0, 0);
            this.m_MaterialGrid.Name = "m_MaterialGrid";
            this.m_MaterialGrid.ParentGrid = null;
            this.m_MaterialGrid.PrimaryKeyName = "";
            this.m_MaterialGrid.Rows.DefaultSize = 18;
            this.m_MaterialGrid.ShowCursor = true;
            this.m_MaterialGrid.Size = new System.Drawing.Size(800, 488);
            this.m_MaterialGrid.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;" +
                "ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;" +
                "ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{" +
                "BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{" +
                "BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\t";
            this.m_MaterialGrid.TabIndex = 0;
            this.m_MaterialGrid.UIElement = null;
            this.m_MaterialGrid.UserData = null;
            this.m_MaterialGrid.UserData2 = null;
            this.m_MaterialGrid.UserData3 = null;
            this.m_MaterialGrid.UserData4 = null;
            // 
            // MaterialSelect
            // 
            this.Controls.Add(this.m_MaterialGrid);
            this.Name = "MaterialSelect";
            this.Size = new System.Drawing.Size(800, 488);
            ((System.ComponentModel.ISupportInitialize)(this.m_MaterialGrid)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
        public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
        {
            base.FilterGrid(keyWord, ShowBig0, SoSoFind);
            if (m_MaterialGrid == null)
            {
                return;
            }
            string filter_Price = "(Price>0) ";
            m_Filter.Length = 0;

            if (keyWord.Trim().Length > 0)
            {
                string tmp = keyWord.Trim();
                // Percent signs and single quotes are removed rather than escaped, so the text
                // cannot end the quoted pattern or add a wildcard of its own.
                tmp = tmp.Replace("%", "").Replace("'", "");
                // [ and * are wrapped in brackets so LIKE matches them as plain characters.
                tmp = tmp.Replace("[", "[[]").Replace("*", "[*]");
                // SoSoFind wraps the pattern in % for a contains-match; otherwise LIKE must match
                // the whole column value. Example: "12" gives %12% with SoSoFind, or exactly 12
                // without.
                if (SoSoFind) tmp = "%" + tmp + "%";
                m_Filter.Append(" ( GljCode LIKE '" + tmp + "' OR Name LIKE '" + tmp + "' OR Spell LIKE '" + tmp + "')");
            }
            DataTable dt = (DataTable)m_MaterialGrid.DataSource;
            // Three outcomes: price and keyword joined with AND, price alone for a blank keyword,
            // or keyword alone (empty means every row) when ShowBig0 is false.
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
