/*
 * Declares a one-method interface for updating a control's data.
 */
using System;

namespace ZalbeRex {
#region Enum

#endregion
#region delegate

#endregion
#region interface 

public interface IDataControl
   {
      void UpdateData(bool read,object par);
   }
#endregion
}
