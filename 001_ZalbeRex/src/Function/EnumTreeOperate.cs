/*
 * Declares tree-operation codes, aggregation callback signatures, grid status and type enums, and
 * callbacks run after data binding and when a drop-down closes.
 */
using System;
using System.Collections;

namespace ZalbeRex.Function {
#region Enum
    /// <summary>
    /// Values run from 1 to 8 with no zero member, so an uninitialised value names no operation.
    /// </summary>
    public enum EnumTreeOperate {NewRow = 1,DeleteRow = 2, InsertBrother = 3, 
                                         InsertChild = 4, MoveUp = 5,MoveDown = 6, Upgrade = 7, Degrade = 8}


    #endregion
    #region delegate
    public delegate double AggreteFunction(ArrayList _rows,int col, int colPercent);
    /// <summary>
    /// Like AggreteFunction, but takes several column indices and returns an array of doubles.
    /// </summary>
    public delegate double[] AggreteMultiColsFunction(ArrayList _rows,int[] cols,int colPercent);
    
    #endregion
    #region interface 

    #endregion
}


namespace ZalbeRex {
    #region Enum
    public enum EnumStatusMode {Normal = 0,Warring = 1}
    public enum EnumGridType {GRID = 0,TREE = 1};
 
    #endregion
    #region delegate
    public delegate void OnAfterDataBindFunc(BaseGrid grid) ;
    #endregion
    #region interface 
    #endregion
}


namespace ZalbeRex.FlexMultiColumnDropDown {
    #region Enum
    #endregion
    #region delegate
    public delegate void WhenClosed(Object par,MultiColumnDropDown win);
    #endregion
    #region interface 
    #endregion
}
