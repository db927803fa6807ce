// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// the grid events.
using System;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        public event RangeEventHandler BeforeRowColChange;
        public event RangeEventHandler AfterRowColChange;
        public event RangeEventHandler BeforeSelChange;
        public event RangeEventHandler AfterSelChange;
        public event EventHandler RowColChange;
        public event EventHandler SelChange;
        public event RowColEventHandler BeforeEdit;
        public event RowColEventHandler StartEdit;
        public event RowColEventHandler SetupEditor;
        public event ValidateEditEventHandler ValidateEdit;
        public event RowColEventHandler AfterEdit;
        public event EventHandler ChangeEdit;
        public event RowColEventHandler LeaveEdit;
        public event KeyEditEventHandler KeyDownEdit;
        public event KeyPressEditEventHandler KeyPressEdit;
        public event RowColEventHandler CellChanged;
        public event RowColEventHandler CellButtonClick;
        public event OwnerDrawCellEventHandler OwnerDrawCell;
        public event RowColEventHandler BeforeResizeColumn;
        public event RowColEventHandler AfterResizeColumn;
        public event SortColEventHandler BeforeSort;
        public event SortColEventHandler AfterSort;
        public event BeforeMouseDownEventHandler BeforeMouseDown;
        public event RangeEventHandler BeforeScroll;
        public event RangeEventHandler AfterScroll;
        public event RowColEventHandler BeforeCollapse;
        public event RowColEventHandler AfterCollapse;

        protected virtual void OnBeforeRowColChange(RangeEventArgs e) => BeforeRowColChange?.Invoke(this, e);
        protected virtual void OnAfterRowColChange(RangeEventArgs e) => AfterRowColChange?.Invoke(this, e);
        protected virtual void OnBeforeSelChange(RangeEventArgs e) => BeforeSelChange?.Invoke(this, e);
        protected virtual void OnAfterSelChange(RangeEventArgs e) => AfterSelChange?.Invoke(this, e);
        protected virtual void OnRowColChange(EventArgs e) => RowColChange?.Invoke(this, e);
        protected virtual void OnSelChange(EventArgs e) => SelChange?.Invoke(this, e);
        protected virtual void OnBeforeEdit(RowColEventArgs e) => BeforeEdit?.Invoke(this, e);
        protected virtual void OnStartEdit(RowColEventArgs e) => StartEdit?.Invoke(this, e);
        protected virtual void OnSetupEditor(RowColEventArgs e) => SetupEditor?.Invoke(this, e);
        protected virtual void OnValidateEdit(ValidateEditEventArgs e) => ValidateEdit?.Invoke(this, e);
        protected virtual void OnAfterEdit(RowColEventArgs e) => AfterEdit?.Invoke(this, e);
        protected virtual void OnChangeEdit(EventArgs e) => ChangeEdit?.Invoke(this, e);
        protected virtual void OnLeaveEdit(RowColEventArgs e) => LeaveEdit?.Invoke(this, e);
        protected virtual void OnKeyDownEdit(KeyEditEventArgs e) => KeyDownEdit?.Invoke(this, e);
        protected virtual void OnKeyPressEdit(KeyPressEditEventArgs e) => KeyPressEdit?.Invoke(this, e);
        protected virtual void OnCellChanged(RowColEventArgs e) => CellChanged?.Invoke(this, e);
        protected virtual void OnCellButtonClick(RowColEventArgs e) => CellButtonClick?.Invoke(this, e);
        protected virtual void OnOwnerDrawCell(OwnerDrawCellEventArgs e) => OwnerDrawCell?.Invoke(this, e);
        protected virtual void OnBeforeResizeColumn(RowColEventArgs e) => BeforeResizeColumn?.Invoke(this, e);
        protected virtual void OnAfterResizeColumn(RowColEventArgs e) => AfterResizeColumn?.Invoke(this, e);
        protected virtual void OnBeforeSort(SortColEventArgs e) => BeforeSort?.Invoke(this, e);
        protected virtual void OnAfterSort(SortColEventArgs e) => AfterSort?.Invoke(this, e);
        protected virtual void OnBeforeMouseDown(BeforeMouseDownEventArgs e) => BeforeMouseDown?.Invoke(this, e);
        protected virtual void OnBeforeScroll(RangeEventArgs e) => BeforeScroll?.Invoke(this, e);
        protected virtual void OnAfterScroll(RangeEventArgs e) => AfterScroll?.Invoke(this, e);
        protected virtual void OnBeforeCollapse(RowColEventArgs e) => BeforeCollapse?.Invoke(this, e);
        protected virtual void OnAfterCollapse(RowColEventArgs e) => AfterCollapse?.Invoke(this, e);
    }
}
