/*
 * Page holding the labour list grid, filtered in place through the DataTable default view.
 * FilterGrid builds a LIKE pattern from the search text over GljCode, Name and Spell, optionally
 * requires Price above zero, and assigns the combined string to RowFilter. The grid must be bound
 * to a DataTable before filtering.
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
    /// ManualSelect 的摘要说明。
    /// </summary>
    public class ManualSelect : PageBaseWithFilter
    {
        BaseGrid m_GridManual;
        public BaseGrid GridManual
        {
            get { return m_GridManual; }
        }

        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Scratch builder for the keyword part of the filter, cleared at the start of every
        /// FilterGrid call.
        /// </summary>
        StringBuilder m_Filter = new StringBuilder();

        public ManualSelect()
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
            this.m_GridManual = new BaseGrid();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).BeginInit();
            this.SuspendLayout();
            // 
            // m_GridManual
            // 
            this.m_GridManual.AutoResize = false;
            this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFix" +
                "ed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom" +
                ";}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridManual.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridManual.ExtendLastCol = true;
            this.m_GridManual.GridCaption = "";
            this.m_GridManual.GridName = "GRIDSTATUS_插入定额_人工";
            this.m_GridManual.Location = new System.Drawing.Point(0, 0);
            this.m_GridManual.Name = "m_GridManual";
            this.m_GridManual.ParentGrid = null;
            this.m_GridManual.PrimaryKeyName = "";
            this.m_GridManual.Rows.DefaultSize = 18;
            this.m_GridManual.ShowCursor = true;
            this.m_GridManual.Size = new System.Drawing.Size(792, 368);
            this.m_GridManual.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;" +
                "ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;" +
                "ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{" +
                "BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{" +
                "BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:" +
                "ControlDarkDark;ForeColor:White;}\t";
            this.m_GridManual.TabIndex = 0;
            this.m_GridManual.UIElement = null;
            this.m_GridManual.UserData = null;
            this.m_GridManual.UserData2 = null;
            this.m_GridManual.UserData3 = null;
            this.m_GridManual.UserData4 = null;
            // 
            // ManualSelect
            // 
            this.Controls.Add(this.m_GridManual);
            this.Name = "ManualSelect";
            this.Size = new System.Drawing.Size(792, 368);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        public override void FilterGrid(string keyWord, bool ShowBig0, bool SoSoFind)
        {
            base.FilterGrid(keyWord, ShowBig0, SoSoFind);
            if (m_GridManual == null)
            {
                return;
            }
            string filter_Price = "(Price>0) ";
            m_Filter.Length = 0;

            // A null keyWord throws here; text that trims to nothing skips the keyword clause
            // entirely.
            if (keyWord.Trim().Length > 0)
            {
                string tmp = keyWord.Trim();
                tmp = tmp.Replace("%", "").Replace("'", "");
                // Replacing [ first keeps the later [*] from being escaped again; e.g. "a[b"
                // becomes a[[]b, matching a literal bracket. With SoSoFind false the pattern has
                // no % and must match the whole value.
                tmp = tmp.Replace("[", "[[]").Replace("*", "[*]");
                if (SoSoFind) tmp = "%" + tmp + "%";
                m_Filter.Append(" ( GljCode LIKE '" + tmp + "' OR Name LIKE '" + tmp + "' OR Spell LIKE '" + tmp + "')");
            }
            DataTable dt = (DataTable)m_GridManual.DataSource;
            // ShowBig0 adds (Price>0), so the table must have a Price column; with no keyword that
            // condition stands alone. When ShowBig0 is false the keyword clause, possibly empty,
            // is the entire filter.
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
