/*
 * Declares dialog types: an enum of two analysis kinds and two callback delegate signatures.
 */
using System;

namespace ZalbeRex {
    #region Enum

    #endregion
    #region delegate

    #endregion
    #region interface 

    #endregion
}


namespace ZalbeRex.Dialog {
    #region Enum
    /// <summary>
    /// Numbering starts at 1, so the default value 0 matches no named member.
    /// </summary>
    public enum EnumAnalyseKind {EngineePrice=1,SubPrice=2}
    #endregion
    #region delegate
    public delegate void StepFunc();
    #endregion
    #region interface 

    #endregion
}
namespace ZalbeRex.Dialog.DlgInsertDetail {
    #region Enum
   
    #endregion
    #region delegate
    public delegate void FuncGridDetail_DoubleClick(Object sender, System.EventArgs e);
    #endregion
    #region interface 
    
    #endregion
}
