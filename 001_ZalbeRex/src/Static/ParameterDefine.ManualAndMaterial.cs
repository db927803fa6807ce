/*
 * Turns one row of UI data into the SqlParameter arrays for the select, insert, update and delete
 * commands on manual-calculation and material records. Most methods cast their object argument to
 * a DataRow, read the cells through the column-name constants of the matching grid classes, and
 * hand each cell straight to a parameter as its value. Every parameter uses the ten-argument
 * SqlParameter constructor with an empty source column, so its value is fixed when the array is
 * built and is not bound to a DataTable column later. The methods are static, share no state and
 * can be called in any order. The one exception, get_UPDATE_MATERIAL, first queries the database
 * through the module it is given to build a formula string.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.PrjManualCal;
using ZalbeRex.Dialog.ManualConst;
using ZalbeRex.PrjMaterialCal;

namespace ZalbeRex.Static
{
    public partial class ParameterDefine
    {
        public static SqlParameter[] get_SELECT_MANUALCAL(object row)
        {
            // The default is kept when the cast or the column lookup fails, so the query still
            // runs and simply matches "unknown".
            string groupcode = "unknown";
            // A null row, a non-DataRow argument or a row without the GljCode column all throw
            // here and fall to the catch. A DBNull cell does not throw, because its ToString gives
            // an empty string.
            try
            {
                DataRow rt = (DataRow)row;
                groupcode = rt[PrjManualCols.GljCode].ToString();
            }
            catch (Exception)
            {
                groupcode = "unknown";
            }

            SqlParameter[] paras = { 
            new SqlParameter("@GLjCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,groupcode)
                                                 
            };
            return paras;

        }

        /// <summary>
        /// Unlike the select builder, it casts without a guard, so anything other than a DataRow
        /// throws InvalidCastException to the caller.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MANUALCAL(object row)
        {
            DataRow rt = (DataRow)row;

            // TreeID is the key of the row being updated and is the only Int parameter. The other
            // nine parameters carry the editable columns, including CalBase, which the insert
            // builder does not send.
            object TreeID = rt[PrjManualCalSLCols.ColTreeID];
            SqlParameter[] paras = { 
            		new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
            		DataRowVersion.Proposed,TreeID),
                    new SqlParameter("@TreeCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColTreeCode]),
                    new SqlParameter("@UserCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColUserCode]),
                   
                    new SqlParameter("@Name",SqlDbType.VarChar,150,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColName]),
		            new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColUnit]),
		            new SqlParameter("@Formula",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColFormula]),
		            new SqlParameter("@CalBase",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColCalBase]),
		            new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColPrice]),
		            new SqlParameter("@IsPrice",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColIsPrice]),
		            new SqlParameter("@Memo",SqlDbType.VarChar,250,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColMemo])
                                                 
            };
            return paras;

        }


        /// <summary>
        /// Builds the insert parameters. It sends GLjCode so the new row belongs to a group, but it
        /// sends no CalBase.
        /// </summary>
        public static SqlParameter[] get_INSERT_MANUALCAL(object row)
        {

            DataRow rt = (DataRow)row;

            // @TreeID is an Output parameter with a null value. After the command runs, ADO.NET
            // writes the new id into paras[0].Value, so the caller must keep this array to read
            // the generated key.
            SqlParameter[] paras = { 
		        new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Output,true,0,0,"",
		        DataRowVersion.Proposed,null),
                    new SqlParameter("@GLjCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                    DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColGLjCode]),
		            new SqlParameter("@TreeCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColTreeCode]),
		            new SqlParameter("@UserCode",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColUserCode]),
		            new SqlParameter("@Name",SqlDbType.VarChar,150,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColName]),
		            new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColUnit]),
		            new SqlParameter("@Formula",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColFormula]),
		            new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColPrice]),
		            new SqlParameter("@IsPrice",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColIsPrice]),
		            new SqlParameter("@Memo",SqlDbType.VarChar,250,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColMemo])
                                                 
            };
            return paras;
        }


        /// <summary>
        /// A delete needs only the TreeID key. The same PrjManualCalSLCols column constant is used
        /// by update and insert.
        /// </summary>
        public static SqlParameter[] get_DELETE_MANUALCAL(object row)
        {

            DataRow rt = (DataRow)row;

            SqlParameter[] paras = { 
                    new SqlParameter("@TreeID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0, "",
                    DataRowVersion.Proposed,rt[PrjManualCalSLCols.ColTreeID])
                                                 
            };
            return paras;
        }

        /// <summary>
        /// 保存填报数据
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        public static SqlParameter[] get_UPDATE_MANUALCALSD(object row)
        {
            // The parameters come from PrjManualCalCols rather than PrjManualCalSLCols, so the row
            // must come from the filled-in data table. There are six values: four money additions,
            // an area kind and an added number.
            DataRow rt = (DataRow)row;

            // No key column is sent, only these six values.
            SqlParameter[] paras = { 
		            new SqlParameter("@moneyaddone",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalCols.Colmoneyaddone]),
                    new SqlParameter("@moneyaddtwo",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalCols.Colmoneyaddtwoe]),
                    new SqlParameter("@moneyaddthree",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalCols.Colmoneyaddthree]),
                    new SqlParameter("@moneyaddfour",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalCols.Colmoneyaddfour]),
                    new SqlParameter("@areakind",SqlDbType.Int,4,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalCols.Colareakind]),
                       new SqlParameter("@addnum",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCalCols.Coladdnum])
                                                 
            };
            return paras;

        }


        public static SqlParameter[] get_UPDATE_MANUAL_Append(object row)
        {

            DataRow rt = (DataRow)row;

            // The columns are read through the nested PrjManualCal.PrjManualAppendCols class.
            // GzAndAdvance and Cj are declared Decimal with size 9.
            SqlParameter[] paras = { 
		        new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,rt[PrjManualCal.PrjManualAppendCols.ID]),
                    new SqlParameter("@item",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                    DataRowVersion.Proposed,rt[PrjManualCal.PrjManualAppendCols.Item]),
		            new SqlParameter("@GzAndAdvance",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualCal.PrjManualAppendCols.GzAndAdvance]),
		            new SqlParameter("@Cj",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualCal.PrjManualAppendCols.Cj])
                                                 
            };
            return paras;

        }


        /// <summary>
        /// Area rows carry a name and a quotiety. Both sit with the id under PrjManualAreaCols.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MANUAL_Area(object row)
        {
            DataRow rt = (DataRow)row;

            SqlParameter[] paras = { 
		        new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,rt[PrjManualAreaCols.ID]),
                    new SqlParameter("@AreaName",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                    DataRowVersion.Proposed,rt[PrjManualAreaCols.AreaName]),
		            new SqlParameter("@AreaQuotiety",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualAreaCols.AreaQuotiety])
                                                 
            };
            return paras;

        }


        /// <summary>
        /// Auxiliary rows send Hinge and WaterAndRiver as Decimal. The Base builder below declares
        /// columns of the same names as Float.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MANUAL_Auxiliary(object row)
        {
            DataRow rt = (DataRow)row;

            SqlParameter[] paras = { 
		            new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
		            DataRowVersion.Proposed,rt[PrjManualAuxiliaryCols.ID]),
                
                    new SqlParameter("@item",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualAuxiliaryCols.Item]),
                    new SqlParameter("@Hinge",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualAuxiliaryCols.Hinge]),
                    new SqlParameter("@WaterAndRiver",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualAuxiliaryCols.WaterAndRiver])
                                                 
            };
            return paras;

        }


        public static SqlParameter[] get_UPDATE_MANUAL_Base(object row)
        {
            DataRow rt = (DataRow)row;

            SqlParameter[] paras = { 
		            new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
		            DataRowVersion.Proposed,rt[PrjManualBaseCols.ID]),
                    new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                    DataRowVersion.Proposed,rt[PrjManualBaseCols.GljCode]),
		            new SqlParameter("@name",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualBaseCols.Name]),
		            new SqlParameter("@unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualBaseCols.Unit]),
		            new SqlParameter("@hinge",SqlDbType.Float,20,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualBaseCols.Hinge]),
		            new SqlParameter("@WaterAndRiver",SqlDbType.Float,20,ParameterDirection.Input,true,0,0, "",
                   	DataRowVersion.Proposed,rt[PrjManualBaseCols.WaterAndRiver])
                                                 
            };
            return paras;

        }

        public static SqlParameter[] get_UPDATE_MANUAL_Other(object row)
        {
            DataRow rt = (DataRow)row;

            SqlParameter[] paras = { 
		        new SqlParameter("@id",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,rt[PrjManualOtherCols.ID]),
                    new SqlParameter("@name",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                    DataRowVersion.Proposed,rt[PrjManualOtherCols.Name]),
		            new SqlParameter("@value",SqlDbType.Decimal,9,ParameterDirection.Input,true,0,0, "",
                  	DataRowVersion.Proposed,rt[PrjManualOtherCols.Value])
                                                 
            };
            return paras;

        }


        /// <summary>
        /// Here the argument is the tree code itself, not a DataRow.
        /// </summary>
        public static SqlParameter[] get_SELECT_MATERIAL(object row)
        {
            // Null becomes the literal "unknow". Any other object is converted with ToString, so
            // passing a DataRow here would send its type name and not a code.
            string treecode = row == null ? "unknow" : row.ToString();
            SqlParameter[] paras = { 
		        new SqlParameter("@TreeCode",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,treecode)		       
                                                 
            };
            return paras;
        }


        /// <summary>
        /// Expects row to be an object[] with four slots: [0] a PrjModule used for the database
        /// call, [1] the DataRow being saved, [2] an int[] of column indexes into that row, and [3]
        /// a boxed int. A different layout throws on the casts.
        /// </summary>
        public static SqlParameter[] get_UPDATE_MATERIAL(object row)
        {
            object[] objs = (object[])row;
            PrjModule p = (PrjModule)objs[0];
            DataRow rt = (DataRow)objs[1];
            int[] colIndex = (int[])objs[2];
            int pricenum = (int)objs[3];

            // Runs a database query on every call, so each saved material row costs one extra
            // round trip before its update command.
            string sql = "select ItemName from PriceMaterialCalFormula order by SmallOrder";
            DataSet ds = p.ExecuteDataset(CommandType.Text, sql);

            // Collects "ItemName=value" pairs in the order given by SmallOrder. The i-th formula
            // item is paired with the cell at colIndex[i], so colIndex must be ordered the same
            // way and hold at least as many entries as the query returns rows.
            string num = "";
            DataTable dt = ds.Tables[0];
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                
                //价格计算式

                string value = "";
                // An empty cell, including DBNull whose ToString is empty, is written as "0", so
                // every item always carries a number.
                if (rt[colIndex[i]].ToString().Equals(""))
                    value = "0";
                else
                    value = rt[colIndex[i]].ToString();

                // Example: items A and B with cells "12" and empty produce "A=12,B=0," after the
                // loop.
                num += dt.Rows[i][0].ToString() + "=" + value + ",";
            }
            // Drops the trailing comma, so the example becomes "A=12,B=0". When the query returns
            // no rows, num stays empty and this step is skipped.
            if (num.Trim().Length > 0)
                num = num.Substring(0, num.Length - 1);

            // The formula string goes in last as @ItemFormulaValue, declared VarChar 200. The
            // other parameters copy flags, prices, the drive-sort fields and the memo straight
            // from the row.
            SqlParameter[] paras = { 
		        new SqlParameter("@AllowDelete",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColAllowDelete]),
                new SqlParameter("@TreeId",SqlDbType.Int,4,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColTreeId]),
                new SqlParameter("@GljCode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColGLjCode]),
                new SqlParameter("@Name",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColName]),
		        new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColUnit]),
		        new SqlParameter("@Price",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColPrice]),
                new SqlParameter("@driveSortID",SqlDbType.Int,4,ParameterDirection.Input,true,0,0, "",
                  DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColDriveSortID]),
                 new SqlParameter("@driveSortFee",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                  DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColDriveFee]),
                 new SqlParameter("@driveSortFeename",SqlDbType.VarChar,100,ParameterDirection.Input,true,0,0, "",
                  DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColDriveSortFeeName]),
                 new SqlParameter("@LimitPrice",SqlDbType.Decimal,18,ParameterDirection.Input,true,0,0, "",
                  DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColLimitPrice]),
                new SqlParameter("@IsMainMaterial",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColIsMainMaterial]),
                new SqlParameter("@MasterGive",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.MasterGive]),
                  new SqlParameter("@MasterGive2016",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.MasterGive2016]),
                new SqlParameter("@NotAdjust",SqlDbType.Bit,1,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.NotAdjust]),
                new SqlParameter("@Memo",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColMemo]),
                new SqlParameter("@ItemFormulaValue",SqlDbType.VarChar,200,ParameterDirection.Input,true,0,0, "",
                DataRowVersion.Proposed,num)
		                                 
            };

            return paras;

        }


        /// <summary>
        /// Deletes a material by its GljCode alone. The parameter name is written as it stands.
        /// </summary>
        public static SqlParameter[] get_DELETE_MATERIAL(object row)
        {
            DataRow rt = (DataRow)row;
            SqlParameter[] paras = { 
		        new SqlParameter("@GljCode ",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColGLjCode])
                                                 
            };
            return paras;
        }

        /// <summary>
        /// A new material row sends only its code, tree id, name and unit. Price, flags and formula
        /// are left to a later update through get_UPDATE_MATERIAL.
        /// </summary>
        public static SqlParameter[] get_INSERT_MATERIAL(object row)
        {
            DataRow rt = (DataRow)row;
            SqlParameter[] paras = { 
		        new SqlParameter("@GljCode ",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColGLjCode]),
                new SqlParameter("@TreeId",SqlDbType.Int,4,ParameterDirection.Input,true,0,0,"",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColTreeId]),
		        new SqlParameter("@Name ",SqlDbType.VarChar,50,ParameterDirection.Input,true,0,0,"",
		        DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColName]),
                new SqlParameter("@Unit",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,"",
                DataRowVersion.Proposed,rt[PrjMaterialDetailCols.ColUnit])
                                                 
            };
            return paras;
        }
    }
}
