/*
 * Declares a callback delegate that takes a C1FlexGrid row and an integer colFixed.
 */
using System;

namespace ZalbeRex.PageControls.StepGYS {
    #region Enum
    
    #endregion
    #region delegate
    public delegate void RowDoubleClicked(C1.Win.C1FlexGrid.Row row,int colFixed);
    #endregion
    #region interface 
    
    #endregion
}
