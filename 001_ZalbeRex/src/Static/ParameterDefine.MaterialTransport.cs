/*
 * Builds the SqlParameter arrays that ADO.NET commands use to read and write four kinds of
 * material records: transport fee rows, off-site freight condition rows, material composition rows
 * and off-site freight detail rows. Each static method takes the single object its caller has. It
 * casts that object to a DataRow for writes, or to an int, string or object[] key for selects, and
 * returns a fresh array whose names and order have to match what the command text expects. No
 * state is shared between calls. Every parameter is input-only except the first one in the detail
 * insert, which is an output slot the command fills.
 */
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.PrjMaterialCal;

namespace ZalbeRex.Static
{
    public partial class ParameterDefine
    {
        #region 材料运输费计算

        public static SqlParameter[] get_INSERT_MATERIALDRIVEFEE(object row)
        {
            DataRow rows = (DataRow)row;
            // Each entry uses the full constructor: name, type, size, direction, nullable,
            // precision and scale of 0, an empty source column and the Original version. The value
            // comes last and is read now through the row indexer, which returns the row's default
            // version. Because the source column is empty, a DataAdapter has nothing to remap, and
            // the value passed here is what gets sent.
            return new SqlParameter[15]
                   	{
                   		new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveCode]),
                   		new SqlParameter("@driveSortName ", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveSortName]),
                   		new SqlParameter("@driveunit ", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.Coldriveunit]),
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveSortID]),
                   		new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColPrice]),
                   		new SqlParameter("@TranGoodGride", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranGoodGride]),
                   		new SqlParameter("@BoatGoodGrid", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColBoatGoodGrid]),
                   		new SqlParameter("@CarGoodGrid", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColCarGoodGrid]),
                   		new SqlParameter("@OtherGoodGride", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColOtherGoodGride]),
                   		new SqlParameter("@TranGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranGoodNum]),
                   		new SqlParameter("@CarGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColCarGoodNum]),
                   		new SqlParameter("@BoatGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColBoatGoodNum]),
                   		new SqlParameter("@OtherGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColOtherGoodNum]),
                   		new SqlParameter("@TranAllPercent", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranAllPercent]),
                   		new SqlParameter("@TranPartPercent", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranPartPercent])
                   	};
        }

        /// <summary>
        /// Builds the same fifteen parameters, in the same order and from the same columns, as the
        /// insert builder above. A change to one list has to be repeated in the other to keep the
        /// two commands in step.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MATERIALDRIVEFEE(object row)
        {
            DataRow rows = (DataRow)row;
            return new SqlParameter[15]
                   	{
                   		new SqlParameter("@MaterialCode", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveCode]),
                   		new SqlParameter("@driveSortName ", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveSortName]),
                   		new SqlParameter("@driveunit ", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.Coldriveunit]),
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveSortID]),
                   		new SqlParameter("@Price", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColPrice]),
                   		new SqlParameter("@TranGoodGride", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranGoodGride]),
                   		new SqlParameter("@BoatGoodGrid", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColBoatGoodGrid]),
                   		new SqlParameter("@CarGoodGrid", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColCarGoodGrid]),
                   		new SqlParameter("@OtherGoodGride", SqlDbType.NVarChar, 50,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColOtherGoodGride]),
                   		new SqlParameter("@TranGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranGoodNum]),
                   		new SqlParameter("@CarGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColCarGoodNum]),
                   		new SqlParameter("@BoatGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColBoatGoodNum]),
                   		new SqlParameter("@OtherGoodNum", SqlDbType.Decimal, 18,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColOtherGoodNum]),
                   		new SqlParameter("@TranAllPercent", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranAllPercent]),
                   		new SqlParameter("@TranPartPercent", SqlDbType.NVarChar, 20,ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColTranPartPercent])
                   	};
        }

        /// <summary>
        /// Returns null instead of an array, so a caller that iterates or adds the result to a
        /// command gets a NullReferenceException rather than an empty parameter list.
        /// </summary>
        public static SqlParameter[] get_SELECT_MATERIALDRIVEFEE(object row)
        {
            return null;
        }

        /// <summary>
        /// Only the driveSortID column of the row is read. The other fourteen columns of the fee
        /// row play no part in the delete.
        /// </summary>
        public static SqlParameter[] get_DELETE_MATERIALDRIVEFEE(object row)
        {
            DataRow rows = (DataRow)row;
            return new[]
                   	{
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveFeeCols.ColdriveSortID])
                   	};
        }


        #endregion

        #region 场外运费计算
        /// <summary>
        ///  获取场外运费计算主条件
        /// </summary>
        public static SqlParameter[] get_SELECT_MATERIALDRIVEMAIN(object row)
        {
            // A null argument becomes the key -1. Otherwise the object has to be a boxed int,
            // because unboxing a boxed long, short or string throws InvalidCastException. For
            // example, null gives @driveSortID = -1 and (object)12 gives 12.
            var rows = row == null ? -1 : (int)row;
            return new[]
                   	{
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows)
                   	};
        }

        /// <summary>
        /// Reads seven columns of an off-site freight condition row. driveSortID and ConditionID go
        /// as ints, the code, condition text and address as strings of up to 50 characters, and the
        /// percent and number as decimals.
        /// </summary>
        public static SqlParameter[] get_INSERT_MATERIALDRIVEMAIN(object row)
        {
            var rows = (DataRow)row;
            return new SqlParameter[7]{
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColdriveSortID]),
                   		new SqlParameter("@ConditionID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionID]),
                   		new SqlParameter("@ConditionCode", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionCode]),
                   		new SqlParameter("@Condition", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColCondition]),
                   		new SqlParameter("@ConditionAdress", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionAdress]),
                   		new SqlParameter("@ConditionPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionPercent]),
                   		new SqlParameter("@ConditionNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionNum])
                   	};
        }

        /// <summary>
        /// Same seven parameters, names and order as the insert builder above, read from the same
        /// PrjMaterialDriveMainCols columns.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MATERIALDRIVEMAIN(object row)
        {
            var rows = (DataRow)row;
            return new SqlParameter[7]{
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColdriveSortID]),
                   		new SqlParameter("@ConditionID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionID]),
                   		new SqlParameter("@ConditionCode", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionCode]),
                   		new SqlParameter("@Condition", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColCondition]),
                   		new SqlParameter("@ConditionAdress", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionAdress]),
                   		new SqlParameter("@ConditionPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionPercent]),
                   		new SqlParameter("@ConditionNum", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionNum])
                   	};
        }

        /// <summary>
        /// Sends only the pair driveSortID and ConditionID, so condition rows are identified by
        /// that composite key, unlike the fee delete, which sends driveSortID alone.
        /// </summary>
        public static SqlParameter[] get_DELETE_MATERIALDRIVEMAIN(object row)
        {
            var rows = (DataRow)row;
            return new SqlParameter[2]{
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColdriveSortID]),
                   		new SqlParameter("@ConditionID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveMainCols.ColConditionID])
                   	};
        }

        public static SqlParameter[] get_SELECT_MATERIALCOMP(object row)
        {
             // A null argument gives an empty string for @gljcode. Any non-null argument that is
             // not a string throws InvalidCastException. For example, null gives "" and "A01"
             // gives "A01".
             string rows = row == null ? "" : (string)row;
            return new SqlParameter[1]{
                   		new SqlParameter("@gljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows)
                   	};
        }

        /// <summary>
        /// Sends the parent code, the detail code and that detail's NumPercent value. The insert
        /// builder below produces an identical three-item list, so the two have to change together.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MATERIALCOMP(object row)
        {
            var rows = (DataRow)row;
            return new SqlParameter[3]{
                   		new SqlParameter("@gljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColGLjCode]),
                   		new SqlParameter("@detailgljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColdetailGLjCode]),
                   		new SqlParameter("@NumPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColNumPercent])
                   	};
        }

        /// <summary>
        /// Mirror of the update list: the same three columns, names, types and order.
        /// </summary>
        public static SqlParameter[] get_INSERT_MATERIALCOMP(object row)
        {
            var rows = (DataRow)row;
            return new SqlParameter[3]{
                   		new SqlParameter("@gljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColGLjCode]),
                   		new SqlParameter("@detailgljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColdetailGLjCode]),
                   		new SqlParameter("@NumPercent", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColNumPercent])
                   	};
        }

        /// <summary>
        /// The parent code and the detail code together are the key. NumPercent is not read for a
        /// delete.
        /// </summary>
        public static SqlParameter[] get_DELETE_MATERIALCOMP(object row)
        {
            var rows = (DataRow)row;
            return new SqlParameter[2]{
                   		new SqlParameter("@gljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColGLjCode]),
                   		new SqlParameter("@detailgljcode", SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialCompCols.ColdetailGLjCode])
                   	};
        }

        #region 场外运费计算明细

        public static SqlParameter[] get_SELECT_MATERIALDRIVEDETAIL(object row)
        {
            // The argument is either null or an object array whose first two items are boxed ints:
            // index 0 is the driveSortID and index 1 is the ConditionID. A null argument gives -1
            // for both. A non-array argument or a non-int item throws InvalidCastException, and an
            // array with fewer than two items throws IndexOutOfRangeException. For example, new
            // object[] { 4, 9 } gives @driveSortID = 4 and @ConditionID = 9.
            var rows =(object[])row;
            var driveSortID = rows == null ? -1 : (int)rows[0];
            var ConditionID = rows == null ? -1 : (int)rows[1];
            return new[]
                   	{
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , driveSortID),
                   		new SqlParameter("@ConditionID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , ConditionID)
                   	};
        }

        /// <summary>
        /// Builds nine parameters for one freight detail row. An output slot comes first, then the
        /// driveSortID and ConditionID that tie the detail to its condition row, then six more row
        /// columns. Those six include two formula strings of up to 80 characters and a decimal
        /// total.
        /// </summary>
        public static SqlParameter[] get_INSERT_MATERIALDRIVEDETAIL(object row)
        {
            DataRow rows = (DataRow)row;
            // @DriveDtailID is an output parameter with a null starting value, and nothing is read
            // from the row for it. After the command runs, the caller can read whatever the
            // command assigned through the first element of this array. The remaining eight values
            // come from the DataRow indexer, and any DBNull column is sent as SQL NULL.
            return new SqlParameter[9]{
                   		new SqlParameter("@DriveDtailID", SqlDbType.Int, 4, ParameterDirection.Output, true, 0, 0,"",DataRowVersion.Original , null),
                   		new SqlParameter("@driveSortID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColdriveSortID]),
                   		new SqlParameter("@ConditionID", SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColConditionID]),
                   		new SqlParameter("@DriveFeeSortName", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColDriveFeeSortName]),
                   		new SqlParameter("@DriveBEAdress", SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColDriveBEAdress]),
                   		new SqlParameter("@DriveLenght", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColDriveLenght]),
                   		new SqlParameter("@DriveFeeFormula", SqlDbType.NVarChar, 80, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColDriveFeeFormula]),
                   		new SqlParameter("@DriveFeeFormulaOther", SqlDbType.NVarChar, 80, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther]),
                   		new SqlParameter("@DriveFeeSUM", SqlDbType.Decimal, 18, ParameterDirection.Input, true, 0, 0,"",DataRowVersion.Original , rows[PrjMaterialDriveDetailCols.ColDriveFeeSUM])
                   	};
        }
        #endregion



        #endregion
    }
}
