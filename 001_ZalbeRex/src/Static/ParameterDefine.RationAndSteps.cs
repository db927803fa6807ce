/*
 * Turns DataRows and a few small argument objects into SqlParameter arrays for stored procedure
 * calls. Each static method takes a loosely typed object and casts or parses it. It then copies
 * fields into parameters with fixed names, types, sizes and directions, and returns a new array.
 * No state is shared between calls. Insert builders declare the new key as an Output parameter
 * with no value, for the procedure to fill. The update and delete builders send that key as Input,
 * so they need a row that already holds it.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Dialog;
using ZalbeRex.MaterialFormal;
using ZalbeRex.EngineePrice;

namespace ZalbeRex.Static
{
    /// <summary>
    /// Parameter define for static store procedure
    /// 
    /// All parameter name start with "@".
    /// </summary>
    public partial class ParameterDefine
    {
        #region 工料机明细

        /// <summary>
        /// 新增一条工料机记录参数表
        /// </summary>
        public static SqlParameter[] get_INSERT_PriceRationDetail(object row)
        {
            // The argument must be a DataRow, or the cast throws InvalidCastException. Each column
            // read throws ArgumentException if the row's table lacks that column.
            DataRow rows = (DataRow)row; ;

            // Each entry uses the full SqlParameter constructor: name, type, size, direction,
            // isNullable, precision 0, scale 0, no source column, DataRowVersion.Proposed, and the
            // value. With no source column, the row version has no effect; the value is the last
            // argument.
            SqlParameter[] parameters = new SqlParameter[] {
				new SqlParameter("@GljID",SqlDbType.Int,9,ParameterDirection.Output,
                    true,0,0,String .Empty,DataRowVersion.Proposed,null),
                new SqlParameter("@RationID",SqlDbType.Int,9,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.RationID]),
                new SqlParameter("@SmallOrder",SqlDbType.Int,9,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.SmallOrder]),
                new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.GljCode]),
                new SqlParameter("@unit",SqlDbType.VarChar,20,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.Unit]),
                new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.Price]),
                new SqlParameter("@LimitPrice",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.LimitPrice]),
                new SqlParameter("@OldAmount",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.OldAmount]),
                new SqlParameter("@ChangeFormula",SqlDbType.VarChar,100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.ChangeFormula]),
                new SqlParameter("@NewAmount",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.NewAmount]),
                new SqlParameter("@FeeRate",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.FeeRate]),
                new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.Memo]),
                new SqlParameter("@GljSort",SqlDbType.Int,9,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.GljSort]),
                new SqlParameter("@Team",SqlDbType.VarChar,20,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.Team]),
                new SqlParameter("@CalState",SqlDbType.Bit,1,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.CalState]),
            };

            // @GljID is the first entry, so after the command runs, whatever the procedure
            // assigned to it is read at parameters[0].Value. Reordering this list moves that
            // index.
            return parameters;
        }

        /// <summary>
        /// 删除工料机记录
        /// </summary>
        public static SqlParameter[] get_DELETE_PriceRationDetail(object row)
        {
            // @Remove is always sent as 1; only @GljID comes from the row.
            DataRow rows = (DataRow)row; ;

            // If the GljId cell holds DBNull, @GljID is sent as SQL NULL rather than a key value.
            SqlParameter[] parameters = new SqlParameter[] {
                new SqlParameter("@GljID",SqlDbType.Int,9,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjRationFetailCols.GljId]),
                new SqlParameter("@Remove",SqlDbType.Int,9,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,1),
            };

            // Each call returns new parameter objects. A SqlParameter that is already in one
            // command's collection cannot be added to another, so each command needs its own call.
            return parameters;
        }
        /// <summary>
        /// 选择指定的 RationID
        /// </summary>

        public static SqlParameter[] get_SELECT_RationReplace(object row) {
            // The argument is passed on as the value without a cast. The caller must supply
            // something the provider can convert to Int, or the command fails when it runs.
            SqlParameter[] parameters = new SqlParameter[] {
                new SqlParameter("@RationSortNew",SqlDbType.Int,9,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,row   )
            };
            return parameters;
        }
         #endregion

        #region 分部分项    

        #region 主材表
        public static SqlParameter[] get_UPDATE_PriceMaterialFormula(object row)
        {
            DataRow rows = (DataRow)row;
            // Size is ignored for fixed-length types such as Int, so the 50 on @SmallOrder and the
            // 9 on @ItemID do not limit the values. Only the VarChar sizes cut text. For example,
            // a 60-character ItemName is sent as its first 50 characters.
            SqlParameter[] parameters = new SqlParameter[] {
				new SqlParameter("@ItemID",SqlDbType.Int,9,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.ItemID]),
                new SqlParameter("@ItemName",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.ItemName]),
                new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.Unit]),
                  new SqlParameter("@SmallOrder",SqlDbType.Int,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.SmallOrder]),
            };
            return parameters;
        }
        /// <summary>
        /// Creates an item from its name and unit only. No SmallOrder value from the row reaches
        /// this call.
        /// </summary>
        public static SqlParameter[] get_INSERT_PriceMaterialFormula(object row)
        {
            DataRow rows = (DataRow)row;
            // @ItemID is the first entry and is an Output with no value. After the command runs,
            // the procedure's new key is at parameters[0].Value. That key is what the update and
            // delete builders later send as Input.
            SqlParameter[] parameters = new SqlParameter[] {
				new SqlParameter("@ItemID",SqlDbType.Int,9,ParameterDirection.Output,
                    true,0,0,String .Empty,DataRowVersion.Proposed,null),
                new SqlParameter("@ItemName",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.ItemName]),
                new SqlParameter("@Unit",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.Unit])
            };
            return parameters;
        }
        /// <summary>
        /// Only the key is read, so the other columns of the row may hold any value.
        /// </summary>
        public static SqlParameter[] get_DELETE_PriceMaterialFormula(object row)
        {
            DataRow rows = (DataRow)row;
            // The row's table must have the ItemID column, or the indexer throws ArgumentException
            // before the array is built.
            SqlParameter[] parameters = new SqlParameter[] {
                new SqlParameter("@ItemID",SqlDbType.Int,9,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjMaterialFormulaCols.ItemID]),
            };
            return parameters;
        } 

        #endregion

        #region 章节

        /// <summary>
        /// 定额章节选择准备数据
        /// </summary>
        public static SqlParameter[] get_SelectPar_For_InsertDialog_Par(object row) {
            // The argument must be a DlgInsertDetail.StructForSelect. A null argument throws
            // NullReferenceException when it is unboxed.
            Dialog.DlgInsertDetail.StructForSelect rows = (Dialog.DlgInsertDetail.StructForSelect)row;
            // @TableName, @TableColGlj and @SelWhere carry table, column and filter text for the
            // insert dialog's search. The declared sizes cap them at 20 or 100 characters.
            SqlParameter[] parameters = new SqlParameter[] {
                new SqlParameter("@gljCode",SqlDbType.VarChar,20,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows.gljCode),

                 new SqlParameter("@selfTableGljCode",SqlDbType.VarChar,20,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows.selfTableGlJcode),

                 new SqlParameter("@ISZero",SqlDbType.Bit,1,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows.ISZero),

                 new SqlParameter("@ISLike",SqlDbType.Bit,1,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows.ISLike),

                 new SqlParameter("@TableName",SqlDbType.VarChar,100,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows.TableName),

                 new SqlParameter("@SelectType",SqlDbType.Int,4,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows.SelectType ),

                 new SqlParameter("@TableColGlj",SqlDbType.VarChar,20,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed, rows.TableColGlj),

                 new SqlParameter("@SelWhere",SqlDbType.VarChar,100,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed, rows.SelWhere)
            };

            // ISZero and ISLike are sent as Bit, so true goes as 1 and false as 0. A TableName of
            // 120 characters would be sent as its first 100.
            return parameters;
        }
        /// <summary>
        /// 选择具备ration 的连接
        /// </summary>

        public static SqlParameter[] get_SELECT_RationSort_Chapter(object row) {
            // The argument must be a boxed int. A long, string or null makes the unboxing cast
            // throw.
            SqlParameter[] parameters = new SqlParameter[] {
				new SqlParameter("@RationSort",SqlDbType.Int,10,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,(int)row)
            };
            // The unboxing happens while the array is built, so a wrong argument type fails here,
            // not when the command executes. A boxed 5 is sent as @RationSort 5.
            return parameters;
        }
        #endregion

        #region 定额
        /// <summary>
        /// Casting null to object[] succeeds, so a null argument gets past the cast and reaches the
        /// default values below instead of throwing.
        /// </summary>
        public static SqlParameter[] get_SELECT_RationSort_Ration(object row) {
            // The argument must be an object[] of at least two items: item 0 is the id and item 1
            // is the tree code. If the cast fails, InvalidCastException is thrown.
            object[] rows = (object[])row;
            // These are the defaults used when the array is null. The procedure then receives
            // int.MinValue and the literal "Unknown" instead of a real lookup.
            int rationID = int.MinValue;
            string treeCode = "Unknown";
            // Only the array itself is checked for null. A null item 0 or item 1 still throws
            // NullReferenceException at its ToString call.
            if (rows != null)
            {
                // Item 0 must print as a whole number. int.Parse throws FormatException on text
                // such as "12a", and OverflowException past Int32.
                rationID = int.Parse(rows[0].ToString());
                // Item 1 may be any object, because it is turned into text here. For example, a
                // boxed 3 becomes "3". When sent, the text is cut to the 50 characters declared
                // for @TreeCode.
                treeCode = rows[1].ToString();
            }

            // The id travels under the name @RationCode, even though the local variable is named
            // rationID.
            SqlParameter[] parameters = new SqlParameter[] {
                new SqlParameter("@RationCode",SqlDbType.Int,10,ParameterDirection.Input,true,0,0,String .Empty,DataRowVersion.Proposed,rationID),
                new SqlParameter("@TreeCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,String .Empty,DataRowVersion.Proposed,treeCode)
           };
            // For a null argument the array holds int.MinValue and "Unknown". For {42, "0102"} it
            // holds 42 and "0102".
            return parameters;
        }
        #endregion

        #region 费用步骤

        public static SqlParameter[] get_SELECT_SetpGys(object row)
        {
            // A value of -1 marks an unreadable sort id.
            int  vsortid = -1;
            // Any parse failure sets the id to -1 instead of throwing. This covers a null
            // argument, non-numeric text, and values out of Int32 range. For example, "7" gives 7
            // and "abc" gives -1.
            try
            {
                // int.Parse with default styles allows surrounding spaces and a leading sign, so "
                // 12 " gives 12 and "-3" gives -3. A boxed double 4.0 prints as "4" and parses. A
                // boxed 4.5 prints as "4.5", fails, and ends as -1.
                vsortid = int.Parse(row.ToString());
            }
            catch (Exception)
            {
                // The exception type is not checked. A null, format or overflow failure all end in
                // the same value and cannot be told apart afterwards.
                vsortid = -1;
            }
            // A failed parse does not stop the call. The -1 is sent to the procedure as an
            // ordinary @SortID value.
            SqlParameter[] parameters = new SqlParameter[] {
                 new SqlParameter("@SortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,String .Empty,DataRowVersion.Proposed,vsortid)
           };
            return parameters;
        }
       

        public static SqlParameter[] get_INSERT_SetpGys(object row)
        {
            // The parameter named @SBdriveID takes its value from the colDriveFeeID column.
            // Renaming either name does not rename the other. @TypeName is declared Int, so its
            // cell must hold a number or DBNull.
            DataRow rows = (DataRow)row;
            // The insert and update step lists must keep the same parameter names, types and sizes
            // for the shared fields. Update adds only the @TreeID key as an Input.
            SqlParameter[] parameters = new SqlParameter[] {
                 new SqlParameter("@SortID",SqlDbType.Int, 4,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colSortID]),
                   
				 new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Output,
                    false,0,0,String .Empty,DataRowVersion.Proposed,null),
                  
                 new SqlParameter("@TreeCode",SqlDbType.VarChar, 50,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTreeCode]),
                 
				 new SqlParameter("@Code",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colCode]),

                 new SqlParameter("@Name",SqlDbType.VarChar, 100,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colName]),
                
				 new SqlParameter("@GGxh",SqlDbType.VarChar,100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colGGxh]),                 
                   
                 new SqlParameter("@Unit",SqlDbType.VarChar,10,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colUnit]),
                   
                 new SqlParameter("@Amount",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colAmount]),

                 new SqlParameter("@CalBase",SqlDbType.VarChar,200,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colCalBase]),
                   
                 new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colPrice]), 
                   
                 new SqlParameter("@PriceID",SqlDbType.Int,4,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colPriceID]),
                   
                 new SqlParameter("@FixturePrice",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colFixturePrice]),
                   
                 new SqlParameter("@Total",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTotal]), 

                 new SqlParameter("@FixtureTotal",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colFixtureTotal]),
                   
                 new SqlParameter("@TypeName",SqlDbType.Int,4,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTypeName]), 
                   
                 new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colMemo]),
                   
                //新加入主材费固定部分
				 new SqlParameter("@IsMainFixture",SqlDbType.Bit,1,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colIsMainFixture]),
                
				 new SqlParameter("@PriceCode",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colPriceCode]), 
                    
				 new SqlParameter("@IsSum",SqlDbType.Bit,1,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colIsSum]),

				  new SqlParameter("@SBdriveID",SqlDbType.Int,4,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colDriveFeeID]),

				  new SqlParameter("@Assortcode",SqlDbType.VarChar,50,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colAssortcode])
            };

            // A cell holding DBNull, such as an empty Memo, is sent as SQL NULL. A string longer
            // than its declared size is cut; for example, a 250-character CalBase is sent as its
            // first 200.
            return parameters;
        }


        public static SqlParameter[] get_DELETE_StepGys(object row)
        {
            // Only @TreeID identifies the step to delete.
            DataRow rows = (DataRow)row;
            SqlParameter[] parameters = new SqlParameter[] {
                 new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTreeID]),
            };
            return parameters;
        }

        public static SqlParameter[] get_UPDATE_StepGys(object row)
        {
            DataRow rows = (DataRow)row;
            // @TreeID is an Input here and holds the existing key. Every other field matches the
            // insert list one to one, so a column added to one list must also be added to the
            // other.
            SqlParameter[] parameters = new SqlParameter[] {
                 new SqlParameter("@TreeID",SqlDbType.Int, 4,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTreeID]),
                 
				 new SqlParameter("@SortID",SqlDbType.Int, 4,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colSortID]),

                 new SqlParameter("@TreeCode",SqlDbType.VarChar, 50,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTreeCode]),

				 new SqlParameter("@Code",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colCode]),

                 new SqlParameter("@Name",SqlDbType.VarChar, 100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colName]),
                
				 new SqlParameter("@GGxh",SqlDbType.VarChar,100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colGGxh]),                 
                   
                 new SqlParameter("@Unit",SqlDbType.VarChar,10,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colUnit]),
                   
                 new SqlParameter("@Amount",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colAmount]),

                 new SqlParameter("@CalBase",SqlDbType.VarChar,200,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colCalBase]),
                   
                 new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colPrice]), 
                   
                 new SqlParameter("@PriceID",SqlDbType.Int,4,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colPriceID]),
                   
                 new SqlParameter("@FixturePrice",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colFixturePrice]),
                   
                 new SqlParameter("@Total",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTotal]), 

                 new SqlParameter("@FixtureTotal",SqlDbType.Decimal,18,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colFixtureTotal]),
                   
                 new SqlParameter("@TypeName",SqlDbType.Int,4,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colTypeName]), 
                   
                 new SqlParameter("@Memo",SqlDbType.VarChar,100,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colMemo]),


				 new SqlParameter("@IsMainFixture",SqlDbType.Bit,1,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colIsMainFixture]),
                
				 new SqlParameter("@PriceCode",SqlDbType.VarChar,50,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colPriceCode]), 
                    
				 new SqlParameter("@IsSum",SqlDbType.Bit,1,ParameterDirection.Input,
                     true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colIsSum]),

				 new SqlParameter("@SBdriveID",SqlDbType.Int,4,ParameterDirection.Input,
                    false,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colDriveFeeID]),

				  new SqlParameter("@Assortcode",SqlDbType.VarChar,50,ParameterDirection.Input,
                    true,0,0,String .Empty,DataRowVersion.Proposed,rows[PrjStepGys.PrjStepGysCols.colAssortcode])
             };
            // This list has no Output entries, so nothing needs to be read back after an update
            // runs.
            return parameters;
        }
        #endregion
        #endregion
    }
}
