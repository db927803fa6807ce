// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// event arguments and delegates of the grid events the callers handle.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
    public delegate void BeforeMouseDownEventHandler(object sender, BeforeMouseDownEventArgs e);
    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);
    public delegate void SortColEventHandler(object sender, SortColEventArgs e);

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }

    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
        public bool Cancel { get; set; }
    }

    public class BeforeMouseDownEventArgs : EventArgs
    {
        public BeforeMouseDownEventArgs(MouseButtons button) { Button = button; }
        public MouseButtons Button { get; }
        public bool Cancel { get; set; }
    }

    /// <summary>
    /// This stub gives handlers no Graphics or Bounds to draw with, which C1FlexGrid's
    /// OwnerDrawCellEventArgs provides.
    /// </summary>
    public class OwnerDrawCellEventArgs : EventArgs
    {
        public OwnerDrawCellEventArgs(int row, int col, CellStyle style, string text, Image image)
        { Row = row; Col = col; Style = style; Text = text; Image = image; }
        public int Row { get; }
        public int Col { get; }
        public CellStyle Style { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
    }

    /// <summary>
    /// Empty in this stub, whereas C1FlexGrid's SortColEventArgs carries the column, the sort order
    /// and a Handled flag.
    /// </summary>
    public class SortColEventArgs : EventArgs
    {
    }
}

namespace C1.Win
{
    /// <summary>
    /// Contract of a control that the grid hosts as a cell editor (Column.Editor).
    /// </summary>
    public interface IC1EmbeddedEditor
    {
        void C1EditorInitialize(object value, System.Collections.IDictionary editorAttributes);
        object C1EditorGetValue();
        void C1EditorSetValue(object value);
        bool C1EditorValueIsValid();
        void C1EditorUpdateBounds(Rectangle rc);
        string C1EditorFormat(object value, string mask);
        System.Drawing.Design.UITypeEditorEditStyle C1EditorGetStyle();
        bool C1EditorKeyDownFinishEdit(KeyEventArgs e);
    }
}
