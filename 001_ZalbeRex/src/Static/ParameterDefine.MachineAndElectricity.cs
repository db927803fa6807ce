/*
 * Builds the SqlParameter arrays for commands on the drive-detail calculation table, the machine
 * fee main and detail tables, and the electricity parameter and machinery tables, with one static
 * method per command. Row-based methods cast their argument to a DataRow and copy column values
 * into input parameters at call time. Lookup methods either turn the argument into a string key or
 * ignore it and send fixed values. No state is kept between calls, so the methods can run in any
 * order, and parameter names have to stay in step with the commands that receive them.
 */
using System;
using System.Data;
using System.Data.SqlClient;


namespace ZalbeRex.Static
{
       public partial class ParameterDefine
    {
        /// <summary>
        /// 获取更新门驱避雷计算表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_MATERIALDRIVEDETAIL(object row)
        {
            // The `as` cast yields null for anything that is not a DataRow, so a wrong argument
            // shows up as a NullReferenceException at the first column read below, not as an
            // InvalidCastException.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Each parameter uses the long SqlParameter constructor: input direction, nullable,
            // zero precision and scale, an empty source column and DataRowVersion.Default. With no
            // source column the value is not re-read by a data adapter. It is a snapshot taken
            // from the row here, so later edits to the row are not sent. A DBNull in a column goes
            // to the server as SQL NULL.
            SqlParameter[] paramValues = {
              new SqlParameter("@DriveDtailID", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveDtailID]),
               new SqlParameter("@driveSortID", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColdriveSortID]),
               new SqlParameter("@ConditionID", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColConditionID]),
               new SqlParameter("@DriveFeeSortName", System.Data.SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeSortName]),
               new SqlParameter("@DriveBEAdress", System.Data.SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveBEAdress]),
              new SqlParameter("@DriveLenght", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveLenght]),
                new SqlParameter("@DriveFeeFormula", System.Data.SqlDbType.NVarChar, 80, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeFormula]),
                 new SqlParameter("@DriveFeeFormulaOther", System.Data.SqlDbType.NVarChar, 80, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeFormulaOther]),
                  new SqlParameter("@DriveFeeSUM", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveFeeSUM]),
 
          };

            // A new array is built on every call. A SqlParameter can sit in only one parameter
            // collection at a time, so sharing one array between two commands would throw
            // ArgumentException.
            return paramValues;
        }

        /// <summary>
        /// 删除门驱避雷计算表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_DELETE_MATERIALDRIVEDETAIL(object row)
        {
            // Same cast rule as the update builder: a non-DataRow argument fails at the column
            // read with a NullReferenceException.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Only the identifier is sent. Reading a column through the plain indexer throws
            // DeletedRowInaccessibleException if the row is already in the Deleted state, so this
            // has to run while the row can still be read.
            SqlParameter[] paramValues = {
              new SqlParameter("@DriveDtailID", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMaterialCal.PrjMaterialDriveDetailCols.ColDriveDtailID]),
          };

            // The one-element array is returned as-is; the caller adds it to the delete command
            // unchanged.
            return paramValues;
        }

        /// <summary>
        /// 根据树形节点编号查询机电费信息
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_MACHINEMAIN(object row)
        {
            // A null argument becomes the literal "unknow"; anything else is turned into text with
            // ToString. For example, an int 12 is sent as "12", and a string passes through
            // unchanged.
            string args = row == null ? "unknow" : row.ToString();
            // NVarChar with size 100: for an input string parameter, SqlClient sends at most that
            // many characters.
            SqlParameter[] paramValues = {
              new SqlParameter("@TreeCode", System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, args),
          };
            // Unlike the row-based builders, this one never casts, so it accepts any object,
            // including null.
            return paramValues;
        }

        /// <summary>
        ///更新机电费主表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_MACHINEMAIN(object row)
        {
            // A non-DataRow argument leaves r null and fails at the first column read.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Values come from the row's default version. That is the proposed value while an edit
            // is open and the current value otherwise. @GLJCodeOld instead reads the Original
            // version when the row has one, so an edited key still carries its old value. For
            // example, if GLJCode was "A1" and is edited to "A2", @GLJCode is "A2" and @GLJCodeOld
            // is "A1". An added row has no Original version, so both get the same current code.
            SqlParameter[] paramValues = {
              new SqlParameter("@GLJCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGLjCode]),
              new SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColName]),
              new SqlParameter("@Unit", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColUnit]),
              new SqlParameter("@GGName", System.Data.SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGGName]),
              new SqlParameter("@GGNumeric", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGGNumeric]),
              new SqlParameter("@OneTotol", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColOneTotol]),
              new SqlParameter("@OneTotolLimit", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColOneTotolLimit]),
                new SqlParameter("@OneNum", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColOneNum]),
                 new SqlParameter("@TwoTotol", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Default,r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTwoTotol]),
                  new SqlParameter("@TwoTotolLimit", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTwoTotolLimit]),
                  new SqlParameter("@TwoNum", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTwoNum]),

                  new SqlParameter("@ThreeTotol", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColThreeTotol]),
                  new SqlParameter("@ThreeTotolLimit", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColThreeTotolLimit]),
                  new SqlParameter("@ThreeNum", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Default,r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColThreeNum]),

                   new SqlParameter("@Memo", System.Data.SqlDbType.NVarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default,r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColMemo]),
                    new SqlParameter("@ToPrinter", System.Data.SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColToPrinter]),

                    new SqlParameter("@GLJCodeOld", System.Data.SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r.HasVersion(DataRowVersion.Original) ? r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGLjCode, DataRowVersion.Original] : r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGLjCode]),
          };

            // The update array holds sixteen value fields plus @GLJCodeOld, and has no @TreeID.
            // Only the insert builder sends @TreeID.
            return paramValues;
        }

        /// <summary>
        /// 添加机电费主表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_INSERT_MACHINEMAIN(object row)
        {
            // Same cast rule: a non-DataRow argument fails at the first column read.
            System.Data.DataRow r = row as System.Data.DataRow;
            // @TreeID comes first, followed by the same sixteen value fields the update sends,
            // from @GLJCode through @ToPrinter. There is no old-code parameter, since a newly
            // added row has no Original version to read.
            SqlParameter[] paramValues = {
              new SqlParameter("@TreeID", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTreeID]),
              new SqlParameter("@GLJCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGLjCode]),
              new SqlParameter("@Name", System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColName]),
              new SqlParameter("@Unit", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColUnit]),
              new SqlParameter("@GGName", System.Data.SqlDbType.NVarChar, 50, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGGName]),
              new SqlParameter("@GGNumeric", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGGNumeric]),
              new SqlParameter("@OneTotol", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColOneTotol]),
              new SqlParameter("@OneTotolLimit", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColOneTotolLimit]),
                new SqlParameter("@OneNum", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColOneNum]),
                 new SqlParameter("@TwoTotol", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Default,r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTwoTotol]),
                  new SqlParameter("@TwoTotolLimit", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTwoTotolLimit]),
                  new SqlParameter("@TwoNum", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColTwoNum]),

                  new SqlParameter("@ThreeTotol", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColThreeTotol]),
                  new SqlParameter("@ThreeTotolLimit", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColThreeTotolLimit]),
                  new SqlParameter("@ThreeNum", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "",DataRowVersion.Default,r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColThreeNum]),

                   new SqlParameter("@Memo", System.Data.SqlDbType.NVarChar, 200, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default,r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColMemo]),
                    new SqlParameter("@ToPrinter", System.Data.SqlDbType.Bit, 1, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColToPrinter]),
          };

            // The order here is the order the parameters are added to the command; the names, not
            // the positions, tie them to the command text.
            return paramValues;
        }

        /// <summary>
        /// 删除机电费主表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_DELETE_MACHINEMAIN(object row)
        {
            // Same cast rule; the row must also not be in the Deleted state, because the plain
            // indexer cannot read a deleted row.
            System.Data.DataRow r = row as System.Data.DataRow;
            // The delete keys on @GLJCode read from the default version. If the code was edited
            // and the change not yet accepted, the edited value is sent, not the original that the
            // update reads through @GLJCodeOld. For example, an original "A1" edited to "A2" makes
            // this send "A2".
            SqlParameter[] paramValues = {
              new SqlParameter("@GLJCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineMainCols.ColGLjCode]),
          };

            // Returns a fresh single-parameter array on every call.
            return paramValues;
        }

        /// <summary>
        /// 根据编号查询详细机电费信息
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_MACHINEDETAIL(object row)
        {
            // Same null-to-"unknow" and ToString handling as the tree-code lookup, but the
            // parameter size is 20, so at most 20 characters of the key are sent.
            string args = row == null ? "unknow" : row.ToString();
            SqlParameter[] paramValues = {
              new SqlParameter("@GljCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, args),
          };
            // The key travels as @GljCode, the name the detail-table builders below also use.
            return paramValues;
        }

        /// <summary>
        /// 更新机电费详细表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_MACHINEDETAIL(object row)
        {
            // A non-DataRow argument fails at the first column read.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Only six values are sent: the two codes, the new amount, the change formula, the
            // type, and @bultnumber, which is read from the ColbeltNumber column. Unit, price,
            // limit price and old amount are not part of this update. @Type is Int, so its size of
            // 100 is ignored; SqlClient ignores Size for fixed-length types.
            SqlParameter[] paramValues = {
              new SqlParameter("@GljCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColGLjCode]),
               new SqlParameter("@DetailCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColDetailCode]),
                new SqlParameter("@NewAmount", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColNewAmount]),
                 new SqlParameter("@ChangeFormula", System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColChangeFormula]),
                 new SqlParameter("@Type", System.Data.SqlDbType.Int, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColType]),
                 new SqlParameter("@bultnumber", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColbeltNumber])
           
          };

            // Returns the six-element array built above.
            return paramValues;
        }

        /// <summary>
        /// 添加机电费详细表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_INSERT_MACHINEDETAIL(object row)
        {
            // Same cast rule as the other row-based builders.
            System.Data.DataRow r = row as System.Data.DataRow;
            // The insert sends nine values: the two codes, unit, price, limit price, old and new
            // amounts, change formula and type. It does not send @bultnumber, which only the
            // update builder sets.
            SqlParameter[] paramValues = {
              new SqlParameter("@GljCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColGLjCode]),
               new SqlParameter("@DetailCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColDetailCode]),
                new SqlParameter("@Unit", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColUnit]),
                 new SqlParameter("@Price", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColPrice]),
                  new SqlParameter("@LimitPrice", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColLimitPrice]),
                  new SqlParameter("@OldAmount", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColOldAmount]),
                   new SqlParameter("@NewAmount", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColNewAmount]),
                    new SqlParameter("@ChangeFormula", System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColChangeFormula]),
                     new SqlParameter("@Type", System.Data.SqlDbType.Int, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColType]),
          };

            // Returns the nine-element insert array.
            return paramValues;
        }

        /// <summary>
        /// 删除机电费详细表数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_DELETE_MACHINEDETAIL(object row)
        {
            // Same cast rule; the row has to be readable, not yet in the Deleted state.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Both codes are sent, read from the row's default version, so unaccepted edits to
            // either code are what the command receives.
            SqlParameter[] paramValues = {
              new SqlParameter("@GljCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColGLjCode]),
               new SqlParameter("@DetailCode", System.Data.SqlDbType.NVarChar, 100, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjMachine.PrjMachineDetailCols.ColDetailCode]),
          };

            // Returns the two-key array for the detail delete.
            return paramValues;
        }

        /// <summary>
        /// 根据编号查询电量信息
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_DPar(object row)
        {
            // The argument is ignored. The code is the fixed literal "C110010" and the sort value
            // is DFS.DCal, so every call produces an equal parameter set regardless of what is
            // passed.
            string args = "C110010";
            SqlParameter[] paramValues = {
              new SqlParameter("@GljCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, args),
              new SqlParameter("@Sort", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, DFS.DCal),
          };
            // Callers may pass null here, since row is never read.
            return paramValues;
        }

        /// <summary>
        /// 更新电量参数数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_DSFPar(object row)
        {
            // A non-DataRow argument fails at the first column read.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Five values are sent: the Float number, the Int @parID, and the memo, unit and para
            // texts, each of which is NVarChar(400).
            SqlParameter[] paramValues = {
              new SqlParameter("@FldEle_Num", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDParCalCols.ColFldEle_Num]),
              new SqlParameter("@parID", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDParCalCols.ColparID]),
                new SqlParameter("@FldEle_memo", System.Data.SqlDbType.NVarChar, 400, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDParCalCols.ColFldEle_Memo]),
                 new SqlParameter("@FldEle_unit", System.Data.SqlDbType.NVarChar, 400, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDParCalCols.ColFldEle_Unit]),
                  new SqlParameter("@FldEle_para", System.Data.SqlDbType.NVarChar, 400, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDParCalCols.ColFldEle_Para]),
           
          };

            // Returns the five-element parameter array.
            return paramValues;
        }

        /// <summary>
        /// 根据编号查询电量机械信息
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_SELECT_DMachine(object row)
        {
            // Like the electricity parameter lookup, this ignores its argument. It sends the same
            // literal, but as @MaterialCode, with DFSMachine.CYJ as the sort value.
            string args = "C110010";
            SqlParameter[] paramValues = {
              new SqlParameter("@MaterialCode", System.Data.SqlDbType.NVarChar, 20, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, args),
              new SqlParameter("@Sort", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, DFSMachine.CYJ),
          };
            // Every call returns a new array with equal values.
            return paramValues;
        }

      
        /// <summary>
        /// 删除电量机械数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_DELETE_DMachine(object row)
        {
            // Same cast rule; the row must still be readable, so not in the Deleted state.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Only @id is sent, read from the ColID column of the machinery calculation table.
            SqlParameter[] paramValues = {
              new SqlParameter("@id", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDMachineCalCols.ColID]),
          };

            // Returns the single-key array.
            return paramValues;
        }

        /// <summary>
        /// 更新电量机械数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_update_DMachine(object row)
        {
            // A non-DataRow argument fails at the first column read.
            System.Data.DataRow r = row as System.Data.DataRow;
            // Sends @id plus the two Float fields number and numberGG. Float is a fixed-length
            // type, so its declared size of 18 is ignored.
            SqlParameter[] paramValues = {
              new SqlParameter("@id", System.Data.SqlDbType.Int, 4, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDMachineCalCols.ColID]),
              new SqlParameter("@number", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDMachineCalCols.Colnumber]),
              new SqlParameter("@numberGG", System.Data.SqlDbType.Float, 18, ParameterDirection.Input, true, 0, 0, "", DataRowVersion.Default, r[ZalbeRex.PrjDfShui.PrjDMachineCalCols.ColNumberGG]),
           
          };

            // Returns the three-element update array.
            return paramValues;
        }
    }
}
