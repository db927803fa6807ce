// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// the enumerations the callers name.
using System;

namespace C1.Win.C1FlexGrid
{
    public enum AllowDraggingEnum { None }
    public enum AllowMergingEnum { None, FixedOnly, Spill }
    public enum AllowSortingEnum { None, SingleColumn }
    public enum AutoSearchEnum { None, FromCursor }
    public enum DrawModeEnum { Normal, OwnerDraw }
    public enum DropModeEnum { None, Manual }
    public enum FocusRectEnum { None, Light }
    public enum KeyActionEnum { None, MoveDown, MoveAcross }
    public enum NodeTypeEnum { Root, Parent, FirstChild, LastChild, FirstSibling, LastSibling, NextSibling, PreviousSibling, Child }
    public enum SelectionModeEnum { Default, CellRange, Row, RowRange, ListBox }
    /// <summary>General puts numbers on the right and text on the left.</summary>
    public enum TextAlignEnum { LeftCenter, CenterCenter, CenterBottom, RightCenter, GeneralCenter }

    [Flags]
    public enum EditFlags { None = 0 }

    [Flags]
    public enum FileFlags { IncludeFixedCells = 1 }

    [Flags]
    public enum SortFlags { None = 0, Ascending = 1, Descending = 2 }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    /// <summary>Border drawn around the whole grid control.</summary>
    public enum BorderStyleEnum { FixedSingle, Fixed3D, Light3D, Flat, Inset }
}
