/*
 * Fetches the manual-calculation constants for one grade, area kind and engineering type by
 * running the stored procedure dbo.PR_MANUAL_CONST_Get through the supplied PrjModule. Each
 * returned row is stored in ConstTable as a name-to-value pair, so callers can look constants up
 * by name once construction has finished.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;


namespace ZalbeRex.PrjManualCal
{
	/// <summary>
	/// Summary description for ManualConstSL.
	/// </summary>
	public class ManualConstSL
	{
        /// <summary>
        /// Keys are the objects in each result row's name column, and values come from the matching
        /// value column. A name returned twice keeps the value from the later row, because the
        /// indexer overwrites rather than throwing as Add would.
        /// </summary>
        public System.Collections.Hashtable ConstTable = new System.Collections.Hashtable();

		public ManualConstSL(PrjModule module,int grade,int AreaKind,int EngineeType)
		{

            string strSQl = "dbo.PR_MANUAL_CONST_Get";
            // The AreaKind argument is bound to the @AreaCode parameter; all three parameters are
            // integer inputs.
            SqlParameter[] paras = {
                                        new SqlParameter("@Grade",SqlDbType.Int,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,grade),
                                       new SqlParameter("@EngineeType",SqlDbType.Int,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,EngineeType),
                                       new SqlParameter("@AreaCode",SqlDbType.Int,20,ParameterDirection.Input,true,0,0,"",DataRowVersion.Current,AreaKind)

                                   };
            DataSet detail = module.ExecuteDataset(strSQl, paras);

            // Only the first result table is read; if it has no rows, ConstTable stays empty.
            foreach (DataRow row in detail.Tables[0].Rows)
            {

                ConstTable[row["name"]] = row["value"];
            }

		}

        public double BaseSalary
		{

			get
			{

                return 0;
			}

		}

        public double AreaNum
        {
            get
            {

                return 0;
            }
        } 

        public double AreaJt
        {
            get
            {

                return 0;
            }
        } 

        public double WorkJt
        {
            get
            {
                return 0;
            }
        }

        public double DinnerJt
        {
            get { return 0; }
        }

        public double WorkerFlJj
        {
            get {
                return 0;
            }
        }

        public double GhFee
        {
            get {
                return 0;
            }
        }

        public double OlderBxFee
        {
            get
            {
                return 0;
            }
        }

        public double DoctorBxFee
        {
            get {
                return 0;
            }
        }

        public double WorkBxFee
        {
            get {
                return 0;
            }
        }

        public double LostWorkBxJJ
        {
            get {
                return 0;
            }
        }

        public double HouseGjj
        {
            get {
                return 0;
            }
        }
	}
}
