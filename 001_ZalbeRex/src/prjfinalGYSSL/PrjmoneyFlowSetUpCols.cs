/*
 * Zero-based column positions for a setup grid of an id, yearsum and four level values;
 * PrjMoneyFinalSL reads yearsum from ProjTableYearSetup.
 */
using System.Windows.Forms;
using System.Data.SqlClient;
using ZalbeRex;
using ZalbeRex.Static;


namespace ZalbeRex.prjfinalGYSSL
{
    public class PrjmoneyFlowSetUpCols
    {
        public  static int ColId = 0;
        public  static int Colyearsum = 1;
        public  static int Collevel = 2;
        public  static int ColFoundationLevel = 3;
        public  static int ColPeopleLevel = 4;
        public static int ColDependentLevel = 5;
    }
}
