// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// the enumerations the callers name.
using System;

namespace C1.Win.C1FlexGrid
{
    public enum AllowDraggingEnum { None, Columns, Rows, Both }
    public enum AllowFreezingEnum { None, Columns, Rows, Both }
    public enum AllowMergingEnum { None, Free, RestrictRows, RestrictCols, RestrictAll, FixedOnly, Spill, Nodes }
    public enum AllowSortingEnum { None, SingleColumn, MoveDown, MultiColumn }
    public enum AutoSearchEnum { None, FromTop, FromCursor }
    public enum DrawModeEnum { Normal, OwnerDraw }
    public enum DropModeEnum { None, Automatic, Manual }
    public enum FocusRectEnum { None, Light, Heavy, Solid, Raised, Inset }
    public enum KeyActionEnum { None, MoveDown, MoveAcross, MoveAcrossOut }
    public enum NodeTypeEnum { Root, Parent, FirstChild, LastChild, FirstSibling, LastSibling, NextSibling, PreviousSibling, Child }
    public enum SelectionModeEnum { Default, Cell, CellRange, Row, RowRange, Column, ColumnRange, ListBox }
    public enum TextAlignEnum
    {
        LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom,
        RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom
    }
    public enum CellBorderStyleEnum { None, Flat, Double, Raised, Inset, Groove, Fillet, Dotted }
    public enum BorderDirEnum { Both, Horizontal, Vertical }

    [Flags]
    public enum EditFlags { None = 0, AutoSearch = 1, MultiCheck = 2, CycleOnDoubleClick = 4, Default = 7 }

    [Flags]
    public enum FileFlags { None = 0, IncludeFixedCells = 1, ExcludeEmptyRows = 2, AsDisplayed = 4, SaveMergedRanges = 8, VisibleOnly = 16, SelectedRowsOnly = 32 }

    [Flags]
    public enum SortFlags { None = 0, Ascending = 1, Descending = 2, AsDisplayed = 4, IgnoreCase = 8, UseColSort = 16 }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    /// <summary>Border drawn around the whole grid control.</summary>
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Light3D, XpThemes, Flat, Inset }
}
