/*
 * Fixed column indexes for rows of the change-way grid; the detail grid reads colchangewayid from
 * that grid's selected row as its parent key.
 */
using System.Data.SqlClient;
using System.Resources;


namespace ZalbeRex.Foundation.PrjRationChange
{
    public class PrjRationChangeWayCol_admin
    {

        public static readonly int colchangewayid = 0;
        public static readonly int CalMainID = 1;
        public static readonly int CalRationSort = 2;
        public static readonly int Calwayname = 3;
        public static readonly int calnumber = 4;

        public PrjRationChangeWayCol_admin() { }
      
    } 
    
}
