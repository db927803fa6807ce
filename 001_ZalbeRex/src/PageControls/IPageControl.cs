/*
 * Declares a page-control interface like IDataControl, but its UpdateData takes no object
 * argument.
 */
using System;

namespace ZalbeRex.PageControls {
#region Enum

#endregion
#region delegate

#endregion
#region interface 
   
public interface IPageControl
   {
      void UpdateData(bool read);
   }
#endregion
}
