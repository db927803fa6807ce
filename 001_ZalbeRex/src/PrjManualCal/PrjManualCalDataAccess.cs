/*
 * ManualConst loads the named constants for one grade, engineering type and area from a stored
 * procedure into a hashtable. PrjManualCalCols fixes the column positions of the labor formula
 * grid.
 */
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Collections;
using System.Windows.Forms;
using ZalbeRex.Static;
using ZalbeRex.Function;
namespace ZalbeRex.PrjManualCal
{
    public class ManualConst
    {
        public Hashtable ConstTable = new Hashtable();

        public ManualConst(PrjModule module, int grade, int AreaKind, int EngineeType)
        {
            string sql = "dbo.PR_MANUAL_CONST_Get";
            // The AreaKind argument is bound to @AreaCode, and each parameter is an input Int
            // carrying the given value.
            SqlParameter[] paraArray = new SqlParameter[]
			{
				new SqlParameter("@Grade", SqlDbType.Int, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, grade),
				new SqlParameter("@EngineeType", SqlDbType.Int, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, EngineeType),
				new SqlParameter("@AreaCode", SqlDbType.Int, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Proposed, AreaKind)
			};
            DataSet ds = module.ExecuteDataset(sql, paraArray);
            foreach (DataRow row in ds.Tables[0].Rows)
            {
                // Keyed by the name column; when two rows share a name, the later row overwrites
                // the earlier value.
                ConstTable[row["name"]] = row["value"];
            }
        }

        /// <summary>
        /// Each of these properties returns the constant 0 and does not read ConstTable.
        /// </summary>
        public double BaseSalary { get { return 0; } }
        public double AreaNum { get { return 0; } }
        public double AreaJt { get { return 0; } }
        public double WorkJt { get { return 0; } }
        public double DinnerJt { get { return 0; } }
        public double WorkerFlJj { get { return 0; } }
        public double GhFee { get { return 0; } }
        public double OlderBxFee { get { return 0; } }
        public double DoctorBxFee { get { return 0; } }
        public double WorkBxFee { get { return 0; } }
        public double LostWorkBxJJ { get { return 0; } }
        public double HouseGjj { get { return 0; } }
    }

    /// <summary>
    /// <para>标题：人工计算式列索引</para>
    /// <para>创建日期:2010-12-10</para>
    /// </summary> 
    public class PrjManualCalCols
    { 
        /// <summary>
        /// Positions 0 to 7 with no gaps. They are writable static fields, so assigning one changes
        /// the index for every user.
        /// </summary>
        public static int Colorder = 0;
        public static int CollongAreakind = 1;
        public static int Colmoneyaddone=2;
        public static int Colmoneyaddtwoe=3;
        public static int Colmoneyaddthree=4;
        public static int Colmoneyaddfour=5;
        public static int Colareakind = 6;
        public static int Coladdnum = 7;

    }

    
}
