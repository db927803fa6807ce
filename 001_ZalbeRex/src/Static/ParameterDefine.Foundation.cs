/*
 * Each method turns one row, one key or nothing into a fresh SqlParameter array for a stored
 * procedure call, and the caller adds that array to its command. The ration-book list selects all
 * share RationSortSelect, so a null argument reaches the database as a null ration book. For sort
 * trees, materials, mixes and labour entries, the insert builder returns the update builder's
 * array, so each of those pairs always sends the same names in the same order. Rations, their
 * detail lines and labour price lines have inserts of their own that put an output id first. The
 * ration book comes from a second argument everywhere except labour entries, which read it from
 * the row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Foundation.PrjMachine;
using ZalbeRex.Foundation.PrjMaterialCal;
using ZalbeRex.Foundation.PrjAssort;
using ZalbeRex.Foundation.PrjFoundation;
using ZalbeRex.Foundation.PrjManualCal;
using ZalbeRex.Dialog.ChangeMachine;

namespace ZalbeRex.Static
{
    /// <summary>
    /// Parameter sets of the ration-library tool (sort trees, materials, mixes, rations and their
    /// details, labour) and of the machine replacement detail. Values are read from the row's
    /// columns when the set is built; a select given no row sends a marker value that matches
    /// nothing.
    /// </summary>
    public partial class ParameterDefine
    {
        /// <summary>
        /// The select of a ration book's list: the argument is the ration book itself; a null
        /// argument becomes a database null.
        /// </summary>
        private static SqlParameter[] RationSortSelect(object row)
        {
            // DBNull.Value rather than null is put in the parameter, so the procedure gets a
            // database null instead of the parameter going out without a value. A non-null
            // argument is passed on unchanged and must be something that converts to Int, such as
            // the ration book number itself, not a row.
            object rationsort = row == null ? DBNull.Value : row;

            // A new single-element array is built on each call, so two commands never share one
            // SqlParameter object; SqlClient does not let one parameter belong to two collections
            // at once.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        #region PrjMachine.FPrjMachineSort

        /// <summary>
        /// The machine category list of a ration book is read through the shared select, so it
        /// takes the ration book number (or null), not a row.
        /// </summary>
        public static SqlParameter[] get_SELECT_MachineSort_Foundation(object row)
        {
            // No row columns are read here, so any object that SqlClient can send as Int is
            // accepted.
            return RationSortSelect(row);
        }

        /// <summary>
        /// The sort row holds no ration book column, so the caller supplies it.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MachineSort_Foundation(object row, object rationsort)
        {
            // The cast throws InvalidCastException if anything other than a DataRow is passed, and
            // each column lookup below throws if the row's table lacks that column.
            DataRow dr = (DataRow)row;

            // Each value is read from the row when the array is built, so later edits to the row
            // are not picked up by this array. A DBNull cell is sent as a database null. The
            // ration book is the second argument, sent as given.
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjMachineSortCols.ColTreeID]),
                new SqlParameter ("@TreeCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineSortCols.ColTreeCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineSortCols.ColGLjName]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// Same four parameters as the update; the TreeID was taken from the next-id procedure
        /// before the insert.
        /// </summary>
        public static SqlParameter[] get_INSERT_MachineSort_Foundation(object row, object rationsort)
        {
            // The insert therefore sends @TreeID as an input taken from the row, so the row's
            // TreeID column must already hold the new id before this is called.
            return get_UPDATE_MachineSort_Foundation(row, rationsort);
        }

        /// <summary>
        /// A category is removed by its tree id alone.
        /// </summary>
        public static SqlParameter[] get_DELETE_MachineSort_Foundation(object row)
        {
            // Only the tree id is read; the code and name columns of the row are ignored, so a row
            // whose other cells are empty can still be deleted.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjMachineSortCols.ColTreeID])
            };
        }

        #endregion

        #region PrjMaterialCal.FPrjMaterialSort

        /// <summary>
        /// Material categories are shared by every ration book, so no ration book is sent.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MATERIALSort_Foundation(object row)
        {
            // Unlike the machine and mix categories, no ration book argument is taken here, and
            // the three values all come from the material category row.
            DataRow dr = (DataRow)row;

            // The category name is read from the GLjName column of the category row and sent as
            // @Name.
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjMaterialSortCols.ColTreeID]),
                new SqlParameter ("@TreeCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMaterialSortCols.ColTreeCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMaterialSortCols.ColGLjName])
            };
        }

        public static SqlParameter[] get_INSERT_MATERIALSort_Foundation(object row)
        {
            return get_UPDATE_MATERIALSort_Foundation(row);
        }

        /// <summary>
        /// A material category is removed by its tree id only; nothing else in the row is read.
        /// </summary>
        public static SqlParameter[] get_DELETE_MATERIALSort_Foundation(object row)
        {
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjMaterialSortCols.ColTreeID])
            };
        }

        #endregion

        #region PrjMaterialCal.FPrjMaterialDetail

        /// <summary>
        /// Update and insert send the same eight values in the same order; the spell is not sent.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MATERIAL_Foundation(object row)
        {
            // The row is a material detail row; it must carry all eight columns read below or the
            // lookup throws.
            DataRow dr = (DataRow)row;

            // @TreeId ties the material to its category. The three name fields are sent apart: the
            // name, the new name and the sort name, each as VarChar up to 100. The price goes as
            // Decimal and the memo as VarChar up to 200.
            return new SqlParameter[]{
                new SqlParameter ("@TreeId", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColTreeId]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColGLjCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColName]),
                new SqlParameter ("@NameNew", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColNameNew]),
                new SqlParameter ("@NameSort", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColNameSort]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColUnit]),
                new SqlParameter ("@Price", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColPrice]),
                new SqlParameter ("@Memo", SqlDbType.VarChar,200, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColMemo])
            };
        }

        public static SqlParameter[] get_INSERT_MATERIAL_Foundation(object row)
        {
            // The insert sends exactly the update's eight inputs, so there is no output id; a
            // material is keyed by its code, which the row already has when it is inserted.
            return get_UPDATE_MATERIAL_Foundation(row);
        }

        /// <summary>
        /// A material is removed by its code alone.
        /// </summary>
        public static SqlParameter[] get_DELETE_MATERIAL_Foundation(object row)
        {
            // Only the code column is read, so deleting by code removes the material whatever
            // category or price the row shows.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[PrjMaterialDetailCols.ColGLjCode])
            };
        }

        #endregion

        #region PrjAssort.FPrjAssortSort

        /// <summary>
        /// Assort categories are listed per ration book through the shared select, like machine
        /// categories.
        /// </summary>
        public static SqlParameter[] get_SELECT_AssortSort_Foundation(object row)
        {
            // A null argument sends a database null, which is not a marker value.
            return RationSortSelect(row);
        }

        public static SqlParameter[] get_UPDATE_AssortSort_Foundation(object row, object rationsort)
        {
            // Same shape as the machine category update: three values from the row and the ration
            // book from the argument.
            DataRow dr = (DataRow)row;

            // The column constants come from FPrjAssortSortCols; the order TreeID, TreeCode, Name,
            // RationSort matches the machine category set.
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjAssortSortCols.ColTreeID]),
                new SqlParameter ("@TreeCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortSortCols.ColTreeCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortSortCols.ColGLjName]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        public static SqlParameter[] get_INSERT_AssortSort_Foundation(object row, object rationsort)
        {
            // As with machine categories, the insert sends @TreeID as an input, so the new id must
            // already be in the row.
            return get_UPDATE_AssortSort_Foundation(row, rationsort);
        }

        public static SqlParameter[] get_DELETE_AssortSort_Foundation(object row)
        {
            // An assort category is removed by tree id alone; the ration book is not sent, so the
            // id is taken to be unique across books.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjAssortSortCols.ColTreeID])
            };
        }

        #endregion

        #region PrjAssort.FPrjAssortMain

        /// <summary>
        /// The mix list of a ration book is read through the shared select.
        /// </summary>
        public static SqlParameter[] get_SELECT_AssortMain_Foundation(object row)
        {
            return RationSortSelect(row);
        }

        /// <summary>
        /// The strength grade is text; every other mix property is a number. Update and insert
        /// send the same fifteen values; the spell is not sent.
        /// </summary>
        public static SqlParameter[] get_UPDATE_AssortMain_Foundation(object row, object rationsort)
        {
            // The row is a mix row from the assort main grid; the ration book comes from the
            // second argument, not from the row.
            DataRow dr = (DataRow)row;

            // The ration book is sent first here and the category id second, the reverse of the
            // category builders. The order matters only to a caller that reads parameters by
            // index; by name it does not. All eleven numeric mix properties are typed Decimal, and
            // each DBNull cell goes out as a database null.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@TreeId", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColTreeId]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColGljCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColUnit]),
                new SqlParameter ("@QiangDuDengJi", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColQiangDuDengJi]),
                new SqlParameter ("@ShuiNiQiangDu", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColShuiNiQiangDu]),
                new SqlParameter ("@ShuiHueiBi", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColShuiHueiBi]),
                new SqlParameter ("@JiPei", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColJiPei]),
                new SqlParameter ("@MaxLiJing", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColMaxLiJing]),
                new SqlParameter ("@PeiHeBi", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColPeiHeBi]),
                new SqlParameter ("@ChiQi", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColChiQi]),
                new SqlParameter ("@ShuiJiaoBi", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColShuiJiaoBi]),
                new SqlParameter ("@ShaLv", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColShaLv]),
                new SqlParameter ("@Capability", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColCapability])
            };
        }

        public static SqlParameter[] get_INSERT_AssortMain_Foundation(object row, object rationsort)
        {
            // The insert has no output parameter, so the mix keeps the code and category id
            // already in its row.
            return get_UPDATE_AssortMain_Foundation(row, rationsort);
        }

        /// <summary>
        /// A mix is picked out by ration book plus code.
        /// </summary>
        public static SqlParameter[] get_DELETE_AssortMain_Foundation(object row, object rationsort)
        {
            // The delete reads only the code column; with the same code in two ration books, the
            // ration book argument is what keeps the other book's mix.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjAssortMainCols.ColGljCode])
            };
        }

        #endregion

        #region FoundationRation

        /// <summary>
        /// The ration is found by its ID, so the code and the chapter can both change.
        /// </summary>
        public static SqlParameter[] get_UPDATE_FoundationRation_Foundation(object row, object rationsort)
        {
            // The row is a ration row; its ID column must hold the id returned when the ration was
            // inserted.
            DataRow dr = (DataRow)row;

            // @ID is an input here and picks the ration. RationCode, TreeID, name, unit, number
            // sort and number are all overwritten from the row, with the ration book from the
            // argument.
            return new SqlParameter[]{
                new SqlParameter ("@ID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColID]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColTreeID]),
                new SqlParameter ("@RationCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColRationCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,200, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColUnit]),
                new SqlParameter ("@NumberSort", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColNumberSort]),
                new SqlParameter ("@Number", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColNumber])
            };
        }

        /// <summary>
        /// @ID comes first and is an output: the grid writes the new ration's ID from it into the
        /// ID column.
        /// </summary>
        public static SqlParameter[] get_INSERT_FoundationRation_Foundation(object row, object rationsort)
        {
            // Nothing is read from the ID column on insert, so a new row may carry a null or
            // placeholder id.
            DataRow dr = (DataRow)row;

            // The value of @ID is null because an output parameter carries nothing in; after
            // execution its Value holds what the procedure set. The remaining seven parameters
            // match the update's, in the same order.
            return new SqlParameter[]{
                new SqlParameter ("@ID", SqlDbType.Int,4, ParameterDirection.Output,true, 10,0, "", DataRowVersion.Proposed, null),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColTreeID]),
                new SqlParameter ("@RationCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColRationCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,200, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColUnit]),
                new SqlParameter ("@NumberSort", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColNumberSort]),
                new SqlParameter ("@Number", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColNumber])
            };
        }

        /// <summary>
        /// A ration is removed by ration book plus ration code, the key its detail lines use.
        /// </summary>
        public static SqlParameter[] get_DELETE_FoundationRation_Foundation(object row, object rationsort)
        {
            // Deleting by code rather than ID means the row's current code is what counts; if the
            // code was edited in the grid but not yet saved, the value in the row is the one sent.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@RationCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationRationCols.ColRationCode])
            };
        }

        #endregion

        #region FoundationRationDetail

        /// <summary>
        /// Reads the detail lines of one ration; the row is a ration row (only its code is read),
        /// and with no row the marker text is sent as the code.
        /// </summary>
        public static SqlParameter[] get_SELECT_RationDetail_Foundation(object row, object rationsort)
        {
            // The marker stays in place when no ration row is selected, so the grid's select still
            // runs and returns lines for the code "unknown", which no ration is expected to have.
            object rationcode = "unknown";
            // The row is cast only when present, so a null row takes the marker path instead of
            // throwing.
            if (row != null)
            {
                DataRow dr = (DataRow)row;
                // Only the ration code is taken from the row; the ration book comes from the
                // argument, so a ration row of one book with another book's number finds the lines
                // of that other book.
                rationcode = dr[FPrjFoundationRationCols.ColRationCode];
            }
            // Unlike the other select builders, these two parameters use precision 0. A null
            // ration book argument is put in as a plain null value rather than DBNull.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@RationCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationcode)
            };
        }

        /// <summary>
        /// The line is found by its GljId; the name is not stored with the line.
        /// </summary>
        public static SqlParameter[] get_UPDATE_RationDetail_Foundation(object row, object rationsort)
        {
            // The row is a detail line row, not a ration row; it holds its own RationCode column,
            // which is sent back here.
            DataRow dr = (DataRow)row;
            // @GljId picks the line, and the code, unit, amount, team and type are all
            // overwritten. The GljType column is sent as @Type, an Int, and the ration book comes
            // from the argument and is sent last.
            return new SqlParameter[]{
                new SqlParameter ("@GljId", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColGljId]),
                new SqlParameter ("@RationCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColRationCode]),
                new SqlParameter ("@DetailCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColDetailCode]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColUnit]),
                new SqlParameter ("@Amount", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColAmount]),
                new SqlParameter ("@Team", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColTeam]),
                new SqlParameter ("@Type", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColGljType]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// @GljId comes first and is an output: the grid writes the new line's id from it.
        /// </summary>
        public static SqlParameter[] get_INSERT_RationDetail_Foundation(object row, object rationsort)
        {
            // A detail insert reads the same columns as the update except GljId, which the
            // procedure returns.
            DataRow dr = (DataRow)row;
            // The output @GljId is first and the seven inputs follow in the update's order. The
            // row's RationCode must already match its ration, because it is the only link sent
            // between the new line and that ration.
            return new SqlParameter[]{
                new SqlParameter ("@GljId", SqlDbType.Int,4, ParameterDirection.Output,true, 10,0, "", DataRowVersion.Proposed, null),
                new SqlParameter ("@RationCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColRationCode]),
                new SqlParameter ("@DetailCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColDetailCode]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColUnit]),
                new SqlParameter ("@Amount", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColAmount]),
                new SqlParameter ("@Team", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColTeam]),
                new SqlParameter ("@Type", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColGljType]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// A line is removed by its GljId alone.
        /// </summary>
        public static SqlParameter[] get_DELETE_RationDetail_Foundation(object row)
        {
            // Only GljId is read; the ration book and code are not sent, so the id alone must name
            // one line.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@GljId", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationDetailCols.ColGljId])
            };
        }

        #endregion

        #region PrjManualCal.FPrjManual

        /// <summary>
        /// The labour list of a ration book is read through the shared select; the argument is the
        /// ration book number.
        /// </summary>
        public static SqlParameter[] get_SELECT_MANUAL_Foundation(object row)
        {
            return RationSortSelect(row);
        }

        /// <summary>
        /// Update and insert send the same eight values in the same order; the spell is not sent.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MANUAL_Foundation(object row)
        {
            // Labour rows carry their own ration book column, so no ration book argument is taken.
            DataRow dr = (DataRow)row;

            // The ration book is read from the row's Rationsort column, so a row with a DBNull
            // there is sent with a null ration book. The area kind, engineering type and grade are
            // sent as Int and the memo as VarChar up to 200.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.Rationsort]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.GljCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.Name]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.Unit]),
                new SqlParameter ("@AreaKind", SqlDbType.Int,10, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.AreaKind]),
                new SqlParameter ("@EngineeType", SqlDbType.Int,10, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.EngineeType]),
                new SqlParameter ("@Grade", SqlDbType.Int,10, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.Grade]),
                new SqlParameter ("@Memo", SqlDbType.VarChar,200, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.Memo])
            };
        }

        public static SqlParameter[] get_INSERT_MANUAL_Foundation(object row)
        {
            // The insert reuses the update set, so both send the ration book and code from the
            // row, and no id comes back.
            return get_UPDATE_MANUAL_Foundation(row);
        }

        /// <summary>
        /// A labour entry is picked out by ration book plus code.
        /// </summary>
        public static SqlParameter[] get_DELETE_MANUAL_Foundation(object row)
        {
            // Both key values come from the row, so a labour row of one ration book can only
            // delete that book's entry.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.Rationsort]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCols.GljCode])
            };
        }

        #endregion

        #region PrjManualCal.FPrjManualCal

        /// <summary>
        /// Reads the price detail of one labour entry; the row is a labour row (its code and
        /// ration book are read). With no row the marker text and 0 are sent.
        /// </summary>
        public static SqlParameter[] get_SELECT_MANUALCAL_Foundation(object row)
        {
            // The marker code keeps the query valid when no labour row is selected and is not
            // expected to match any entry.
            object gljcode = "unknown";
            // A ration book of 0 is sent with the marker; it goes out as an Int, not as a database
            // null.
            object rationsort = 0;

            // With a row present both defaults are replaced, so the two parameters always come
            // from the same labour row.
            if (row != null)
            {
                DataRow dr = (DataRow)row;
                gljcode = dr[FPrjManualCols.GljCode];
                // The ration book is read from the labour row, not passed in, which is why this
                // select takes a single argument.
                rationsort = dr[FPrjManualCols.Rationsort];
            }
            // The code parameter is spelled @GLjCode here, a different spelling from the @GljCode
            // used by the labour builders.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationsort),
                new SqlParameter ("@GLjCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, gljcode)
            };
        }

        /// <summary>
        /// The line is found by its TreeID; the labour code it belongs to does not change.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MANUALCAL_Foundation(object row, object rationsort)
        {
            // The row is a price detail line; its TreeID column must hold the id returned from the
            // insert.
            DataRow dr = (DataRow)row;
            // @TreeID picks the line. The tree code, user code, name, unit, formula, price, price
            // flag and memo are overwritten. IsPrice is sent as a Bit, and the ration book is the
            // second argument, sent last. The labour code is not sent, so this update cannot move
            // a line to another labour entry.
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColTreeID]),
                new SqlParameter ("@TreeCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColTreeCode]),
                new SqlParameter ("@UserCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColUserCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,150, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColUnit]),
                new SqlParameter ("@Formula", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColFormula]),
                new SqlParameter ("@Price", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColPrice]),
                new SqlParameter ("@IsPrice", SqlDbType.Bit,1, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColIsPrice]),
                new SqlParameter ("@Memo", SqlDbType.VarChar,250, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColMemo]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// @TreeID comes first and is an output: the tree writes the new line's id from it.
        /// </summary>
        public static SqlParameter[] get_INSERT_MANUALCAL_Foundation(object row, object rationsort)
        {
            // On insert the line's labour code is read from the row's GLjCode column, which the
            // update does not read.
            DataRow dr = (DataRow)row;
            // The output @TreeID is first with a null value and is filled in by the procedure. The
            // ten inputs are the update's nine plus @GLjCode, which links the new line to its
            // labour entry.
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Output,true, 0,0, "", DataRowVersion.Proposed, null),
                new SqlParameter ("@GLjCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColGLjCode]),
                new SqlParameter ("@TreeCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColTreeCode]),
                new SqlParameter ("@UserCode", SqlDbType.VarChar,50, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColUserCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,150, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColUnit]),
                new SqlParameter ("@Formula", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColFormula]),
                new SqlParameter ("@Price", SqlDbType.Decimal,18, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColPrice]),
                new SqlParameter ("@IsPrice", SqlDbType.Bit,1, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColIsPrice]),
                new SqlParameter ("@Memo", SqlDbType.VarChar,250, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColMemo]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// A price detail line is removed by its TreeID alone; neither the labour code nor the
        /// ration book is sent.
        /// </summary>
        public static SqlParameter[] get_DELETE_MANUALCAL_Foundation(object row)
        {
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjManualCalCols.ColTreeID])
            };
        }

        #endregion

        #region 换算明细 (Dialog.ChangeMachine.ChangeMachinedetail)

        /// <summary>
        /// The argument is the key pair the detail grid builds from the selected scheme: scheme ID
        /// first, then the ration book the scheme changes to. Without it, -1 is sent for both and
        /// no line matches.
        /// </summary>
        public static SqlParameter[] get_SELECT_MachineChangeMain(object row)
        {
            // -1 is the value sent when the key pair is missing, for both the scheme and the new
            // ration book.
            object changeSort = -1;
            object rationSortNew = -1;
            // The as cast turns anything that is not an object array, including a DataRow or null,
            // into null, so those inputs fall back to -1 instead of throwing.
            object[] keys = row as object[];
            // Only the first two elements are read; any further elements are ignored. For keys {5,
            // 2}, @ChangeSort gets 5 and @RationSortNew gets 2. For a one-element array, both stay
            // -1.
            if (keys != null && keys.Length >= 2)
            {
                changeSort = keys[0];
                rationSortNew = keys[1];
            }
            // These parameters are built with isNullable false and a null source column. The two
            // key values are passed unchanged, so they must be values SqlClient can send as Int.
            return new SqlParameter[]
            {
                new SqlParameter("@ChangeSort", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, changeSort),
                new SqlParameter("@RationSortNew", SqlDbType.Int,4, ParameterDirection.Input,false, 0, 0,null,DataRowVersion.Proposed, rationSortNew)
            };
        }

        #endregion
    }
}
