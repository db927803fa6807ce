/*
 * Builds the SqlParameter arrays sent with database commands for machine entries and their
 * components, other-cost items, foundation chapters and foundation items, plus the search values
 * of the insert-detail dialog. Each method takes the selected value or grid row as a plain object,
 * casts or replaces it, and returns a fresh array whose names, types and sizes must match the
 * command it goes with. Selects take the sort value directly, while updates, inserts and deletes
 * read cells from a DataRow. The detail and chapter writes take the sort value as a separate
 * argument, because it is not read from those rows. No state is shared, so the methods can be
 * called in any order.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Foundation;
using ZalbeRex.Foundation.PrjMachine;
using ZalbeRex.Foundation.PrjFoundation;
using ZalbeRex.Foundation.PrjOther;
using ZalbeRex.Dialog;

namespace ZalbeRex.Static
{
    public partial class ParameterDefine
    {
        #region PrjMachineData.FPrjMachineMain

        /// <summary>
        /// Builds the single key for reading machine entries; the caller passes the sort value
        /// itself, not a DataRow.
        /// </summary>
        public static SqlParameter[] get_SELECT_MACHINEMAIN_Foundation(object row)
        {
            // A null argument is replaced by a database null so the parameter still carries a
            // value and the array keeps its one element.
            object mynumber = row==null?DBNull.Value:row;

            // The arguments are name, type, size, direction, nullable flag, precision, scale,
            // source column, source version and value. With an empty source column no adapter
            // fills the value from a row, so DataRowVersion.Proposed has no effect here and the
            // last argument is the value sent.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, mynumber)
            };
        }

        /// <summary>
        /// Takes a grid DataRow; the cast throws if any other object is passed. Every value is read
        /// straight from the row's current cells, so DBNull in a cell goes to the server unchanged.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MACHINEMAIN_Foundation(object row)
        {
            // The update and insert sets list the same nine parameters in the same order; keep
            // them in step when a column is added.
            DataRow dr = (DataRow)row;
            
            // The indexer reads the row's default version: Proposed while an edit is open,
            // otherwise Current. @NumberSort is filled from ColGGName and @Number from
            // ColGGNumeric, so the names do not match the columns and only this pairing links
            // them. Text longer than a parameter's size is cut when sent; for example, a
            // 120-character name goes out as its first 100 characters.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColRationsort]),
                new SqlParameter ("@TreeId", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColTreeID]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGLjCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColName]),
                new SqlParameter ("@NumberSort", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGGName]),
                new SqlParameter ("@Number", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGGNumeric]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColUnit]),
                new SqlParameter ("@Ischange", SqlDbType.Bit,1, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColIsChange]),
                new SqlParameter ("@Memo", SqlDbType.VarChar,200, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColMemo])
            };
        }

        /// <summary>
        /// Produces exactly the same array as the update set, so whether a row is inserted or
        /// updated depends only on which command the caller runs with it.
        /// </summary>
        public static SqlParameter[] get_INSERT_MACHINEMAIN_Foundation(object row)
        {
            // A null argument passes the cast and then fails with a NullReferenceException at the
            // first cell read; any object other than a DataRow throws InvalidCastException here.
            DataRow dr = (DataRow)row;

            // @Number is the one parameter flagged not nullable, but that flag is only a setting
            // on the parameter: a DBNull in the cell is still sent.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColRationsort]),
                new SqlParameter ("@TreeId", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColTreeID]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGLjCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColName]),
                new SqlParameter ("@NumberSort", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGGName]),
                new SqlParameter ("@Number", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGGNumeric]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColUnit]),
                new SqlParameter ("@Ischange", SqlDbType.Bit,1, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColIsChange]),
                new SqlParameter ("@Memo", SqlDbType.VarChar,200, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColMemo])
            };        
        }


        /// <summary>
        /// Only the sort value and code are sent, so these two cells must already be filled on the
        /// row being removed.
        /// </summary>
        public static SqlParameter[] get_DELETE_MACHINEMAIN_Foundation(object row)
        {
            // A row already marked Deleted has no current values, so reading its cells throws.
            // Build this set before the row is deleted from its table.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColRationsort]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineMainCols.ColGLjCode])
            };
        }

        #endregion

        #region PrjMachineData.FPrjMachineDetail

        /// <summary>
        /// Reads the components of one machine entry. With no selected row it still returns both
        /// parameters, using the marker text for the code and 0 for the sort value.
        /// </summary>
        public static SqlParameter[] get_SELECT_MACHINEDETAIL_Foundation(object row)
        {
            // These defaults are boxed as object so the cell values read below, of whatever type
            // the columns hold, can replace them.
            object machinecode = "unknown";
            object rationsort = 0;

            // Reading these two cells from the main row ties the detail query to whichever machine
            // entry is selected.
            if (row != null)
            {
                // The column constants used below belong to the main machine table, so the row
                // passed in must come from that grid, not from the detail grid.
                DataRow dr = (DataRow)row;
                machinecode = dr[FPrjMachineMainCols.ColGLjCode];
                rationsort = dr[FPrjMachineMainCols.ColRationsort];
            }
            // The default 0 is sent as an Int and the marker text as VarChar(20), the same types
            // the real cell values get. The command therefore always receives both parameters,
            // even when no machine entry is selected.
            return new SqlParameter[]{
                 new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationsort),
                 new SqlParameter ("@machinecode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, machinecode)
			};
        }

        public static SqlParameter[] get_UPDATE_MACHINEDETAIL_Foundation(object row, object rationsort)
        {
            DataRow dr = (DataRow)row;
            // Code parameters here are sized 100, while the main-table @GljCode is sized 20. A
            // machine code written through this set is therefore not cut at 20 characters.
            return new SqlParameter[]{
                new SqlParameter ("@MachineCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColGLjCode]),
                new SqlParameter ("@DetailCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColDetailCode]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColUnit]),
                new SqlParameter ("@Type", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColType]),
                new SqlParameter ("@Amount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColAmount]),
                new SqlParameter ("@MachineCodeold", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColGLjCode]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }


        /// <summary>
        /// Same mapping as the update set minus the old-code parameter; the sort value again comes
        /// from the caller.
        /// </summary>
        public static SqlParameter[] get_INSERT_MACHINEDETAIL_Foundation(object row,object rationsort)
        {
            // The caller's sort value must match the one the parent machine entry was saved with,
            // because that sort value and the machine code are the values tying a component to it.
            DataRow dr = (DataRow)row;
            // @Amount is flagged not nullable only as a setting on the parameter. Whatever the
            // cell holds, including DBNull, is still sent.
            return new SqlParameter[]{
                new SqlParameter ("@MachineCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColGLjCode]),
                new SqlParameter ("@DetailCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColDetailCode]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColUnit]),
                new SqlParameter ("@Type", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColType]),
                new SqlParameter ("@Amount", SqlDbType.Decimal,18, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColAmount]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }


        /// <summary>
        /// A component is picked out by machine code, component code and sort value together, so
        /// all three must be set.
        /// </summary>
        public static SqlParameter[] get_DELETE_MACHINEDETAIL_Foundation(object row, object rationsort)
        {
            // As with the other deletes, read the cells before the row is marked Deleted, or the
            // indexer throws.
            DataRow dr = (DataRow)row;

            // The component code and the machine code come from the row and the sort value from
            // the caller. Removing one component therefore needs the parent's sort value even
            // though the detail row already holds its codes.
            return new SqlParameter[]{
                new SqlParameter ("@MachineCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColGLjCode]),
                new SqlParameter ("@DetailCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjMachineDetailCols.ColDetailCode]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        #endregion

        #region dlgInsertDetail

        /// <summary>
        /// Takes the dialog's search struct instead of a DataRow and maps each field one to one
        /// onto a parameter.
        /// </summary>
        public static SqlParameter[] get_SelectPar_For_InsertDialog_Par_Foundation(object row)
        {
            // This unboxes a copy of the struct, so later changes to the caller's struct do not
            // reach the returned parameters. A null argument throws NullReferenceException, and
            // any other type throws InvalidCastException.
            Foundation.Dialog.DlgInsertDetail.StructForSelect s = (Foundation.Dialog.DlgInsertDetail.StructForSelect)row;

            // @ISZero and @ISLike are Bit parameters, so their fields must hold values convertible
            // to a boolean. @SelWhere and @TableName are limited to 100 characters and the code
            // fields to 20, so longer text is cut when sent.
            return new SqlParameter[]{
                 new SqlParameter ("@gljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.gljCode),
                 new SqlParameter ("@selfTableGljCode", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.selfTableGlJcode),
                 new SqlParameter ("@ISZero", SqlDbType.Bit,1, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.ISZero),
                 new SqlParameter ("@ISLike", SqlDbType.Bit,1, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.ISLike),
                 new SqlParameter ("@TableName", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.TableName),
                 new SqlParameter ("@SelectType", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.SelectType),
                 new SqlParameter ("@TableColGlj", SqlDbType.VarChar,20, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.TableColGlj),
                 new SqlParameter ("@SelWhere", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, s.SelWhere)
			};
        }

        #endregion

        #region PrjOther
        /// <summary>
        /// Same null handling as the machine query: a missing argument becomes a database null.
        /// </summary>
        public static SqlParameter[] get_SELECT_Other_Foundation(object row)
        {
            // Passing a sort value of 0 is not the same as passing null. 0 is sent as an integer,
            // while null becomes a database null.
            object rationsort = row == null ? DBNull.Value : row;

            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// Unlike the machine sets, every parameter in the other-cost sets is flagged not nullable.
        /// The flag does not stop a DBNull cell from being sent.
        /// </summary>
        public static SqlParameter[] get_Update_Other_Foundation(object row)
        {
            // A null or non-DataRow argument fails here or at the first cell read, as in the
            // machine methods.
            DataRow dr = (DataRow)row;
            // An Original version exists for rows loaded from the database or accepted since. A
            // freshly added row has none, so its current code is sent twice. For example, a row
            // loaded with code A01 and edited to A02 sends @GljCode A02 and @GljCodeOld A01. After
            // AcceptChanges both would be A02.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,false, 10,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColRationsort]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColGljCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColUnit]),
                new SqlParameter ("@GljCodeOld", SqlDbType.VarChar,20, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr.HasVersion(DataRowVersion.Original) ? dr[FPrjOtherCols.ColGljCode, DataRowVersion.Original] : dr[FPrjOtherCols.ColGljCode])
			};
        }

        /// <summary>
        /// An other-cost item is picked out by sort value plus code.
        /// </summary>
        public static SqlParameter[] get_delete_Other_Foundation(object row)
        {
            // The row must still be readable, so build these parameters before the row is marked
            // Deleted.
            DataRow dr = (DataRow)row;

            // Sort value and code are read from the row itself here, unlike the detail delete,
            // which takes the sort value from the caller.
            return new SqlParameter[]{
                 new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,false, 10,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColRationsort]),
                 new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed,dr[FPrjOtherCols.ColGljCode])
            };
        }


        /// <summary>
        /// Four values only; nothing else on the row is written on insert.
        /// </summary>
        public static SqlParameter[] get_insert_Other_Foundation(object row)
        {
            // No old code is sent, because a new row has no stored code to look up. The four
            // values match the first four of the update set.
            DataRow dr = (DataRow)row;
            // Name is sized 100 and the code and unit 20. Longer text is cut to those lengths when
            // sent.
            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,false, 10,0, "", DataRowVersion.Proposed,dr[FPrjOtherCols.ColRationsort]),
                new SqlParameter ("@GljCode", SqlDbType.VarChar,20, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed,dr[FPrjOtherCols.ColGljCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColName]),
                new SqlParameter ("@Unit", SqlDbType.VarChar,20, ParameterDirection.Input,false, 0,0, "", DataRowVersion.Proposed, dr[FPrjOtherCols.ColUnit])
			};
        }
        #endregion

        #region FoundationChapter

        /// <summary>
        /// Takes the sort value directly, with the same null-to-database-null replacement as the
        /// other selects.
        /// </summary>
        public static SqlParameter[] get_SELECT_FoundationChapter_Foundation(object row)
        {
            // For example, a sort value of 7 is sent as the integer 7, while null is sent as a
            // database null rather than leaving the parameter without a value.
            object rationsort = row == null ? DBNull.Value : row;

            return new SqlParameter[]{
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, rationsort)
            };
        }

        /// <summary>
        /// The chapter row holds no sort value column in this mapping, so the caller supplies it.
        /// </summary>
        public static SqlParameter[] get_UPDATE_FoundationChapter_Foundation(object row, object rationsort)
        {
            // The same cast rules as the other row-based methods apply. Anything but a DataRow
            // from the chapter grid throws on the cast or on a cell read.
            DataRow dr = (DataRow)row;

            // @TreeID goes first here, while @RationSort comes last. The five row values are read
            // from the default version, so pending edits are included.
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColTreeID]),
                new SqlParameter ("@TreeCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColTreeCode]),
                new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColName]),
                new SqlParameter ("@Content", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColContent]),
                new SqlParameter ("@Range", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColRange]),
                new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };

        }


        /// <summary>
        /// Same six parameters as the update set, in the same order.
        /// </summary>
        public static SqlParameter[] get_INSERT_FoundationChapter_Foundation(object row, object rationsort)
        {
            // The caller's sort value is sent unchanged, so a null argument stays null rather than
            // becoming a database null.
            DataRow dr = (DataRow)row;
            // Content and Range are each cut to 100 characters when sent, like Name and TreeCode.
            return new SqlParameter[]{
                 new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColTreeID]),
                 new SqlParameter ("@TreeCode", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColTreeCode]),
                 new SqlParameter ("@Name", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColName]),
                 new SqlParameter ("@Content", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColContent]),
                 new SqlParameter ("@Range", SqlDbType.VarChar,100, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColRange]),
                 new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, rationsort)
            };

        }


        /// <summary>
        /// A chapter is removed by tree id alone, unlike the other delete sets, which also need the
        /// sort value.
        /// </summary>
        public static SqlParameter[] get_DELETE_FoundationChapter_Foundation(object row)
        {
            // The tree id must be read before the row is marked Deleted, as for every delete set
            // here.
            DataRow dr = (DataRow)row;
            return new SqlParameter[]{
                new SqlParameter ("@TreeID", SqlDbType.Int,4, ParameterDirection.Input,true, 10,0, "", DataRowVersion.Proposed, dr[FPrjFoundationChapterCols.ColTreeID])
            };
        }

        #endregion

        #region FoundationRation

        /// <summary>
        /// Takes the sort value directly; a null argument is replaced by a database null.
        /// </summary>
        public static SqlParameter[] get_SELECT_FoundationRation_Foundation(object row)
        {
            // For example, sort value 3 is sent as the integer 3 and null as a database null.
            object myobj = row == null ? DBNull.Value : row;

            // One-element array, same shape as the other select sets.
            SqlParameter[] arrPar ={
                 new SqlParameter ("@RationSort", SqlDbType.Int,4, ParameterDirection.Input,true, 0,0, "", DataRowVersion.Proposed, myobj)
			};
            // A new array is built on each call, so callers may add to or change the returned
            // parameters without affecting later calls.
            return arrPar;
        }
        #endregion
    }
}
