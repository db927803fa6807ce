/*
 * Defines the column positions and data access for the fee-sort master grid. The columns class
 * fixes indexes 0 to 2. FPrjFetchFeeMain builds stored-procedure commands for select, update,
 * delete and insert, each on the shared m_FConnection with parameters from ParameterDefine. New
 * rows get empty text columns, and deletes are always permitted. CopyTo packs the selected grid
 * rows into a one-table DataSet. PasteFrom takes such a set, gives each row the next free FeeSort
 * code at the right level, saves it, and copies the source sort's FetchFee detail rows to the new
 * id.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using C1.Win.C1FlexGrid;
using ZalbeRex.FetchFee;
using ZalbeRex.Static;

namespace ZalbeRex.Foundation.PrjFetchFee
{

   /// <summary>
   /// Zero-based column indexes shared by the row setup below and by the detail grid, which reads
   /// the parent's FeeSortID at position 0.
   /// </summary>
   public class FPrjFetchFeeMainCols
   {
       public static readonly int ColFeeSortID	 = 0;
       public static readonly int ColFeeSort	 =1;
       public static readonly int ColCalFormula	 =2;
   }

    public class FPrjFetchFeeMain : PrjDataAccess
    {
        public FPrjFetchFeeMain()
        {
            // Pipe-separated captions, one per column in the order of FPrjFetchFeeMainCols; the ID
            // index then points at column 0.
            GridCaption = "FeeSortID|取费名称|计算公式";
           m_ColIdex = new ColIdexs();
            m_ColIdex.ID = FPrjFetchFeeMainCols.ColFeeSortID;
        }

        //comments:on live column, the data is freeze
        public override int DataColFrozen { get { return 3; } }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "PR_FetchFeeSort_SelectAllWRationSortLogic";
            SqlParameter[] parm = ParameterDefine.get_Select_FeeMain_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }
        
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "[DBO].[PR_FetchFeeSort_Update]".Trim();
            SqlParameter[] parm = ParameterDefine.get_Update_FeeMain_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "[DBO].[PR_FetchFeeSort_Delete]";
            SqlParameter[] parm = ParameterDefine.get_Delete_FeeMain_Foundation(row);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand _Comm = new SqlCommand();
            _Comm.Connection = m_FConnection;
      
            _Comm.CommandType = CommandType.StoredProcedure;
            _Comm.CommandText = "[DBO].[PR_FetchFeeSort_Insert]";
            // Unlike the other three commands, insert also passes the module's currently selected
            // ration sort, so the value in effect at save time goes with the new row.
            SqlParameter[] parm = ParameterDefine.get_Insert_FeeMain_Foundation(row, this.TheModuleFoundation.WorldSelectRationsort);
            for (int i = 0; i < parm.Length; i++)
                _Comm.Parameters.Add(parm[i]);
            return _Comm;
        }

        public override void OnBeforeInsertFromUI(DataRow dRow,Row _gridRow,  int colFixed, Row parentGridRow, int parentColFixed, object UserData)
		{
			if( dRow != null )
			{
				// Only the two text columns are set; FeeSortID is not touched here, and the grid
				// row and parent row are ignored.
				dRow[FPrjFetchFeeMainCols.ColFeeSort] = "";
                dRow[FPrjFetchFeeMainCols.ColCalFormula] = "";
			}
		}

		
		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			// Every row may be deleted; no dependency check is made at this level.
			canDelete = true;
		}


        public override void CopyTo(ref object copyToData)
        {
            base.CopyTo(ref copyToData);
            DataSet _TheCopySet = new DataSet();

            DataTable dataFoundation = TheDataTable.Clone();

            // Imports every row from the top to the bottom of the current selection into a clone
            // of the bound table, so the copy has the same schema but is detached from the grid.
            for (int i = TheGrid.Selection.TopRow; i <= TheGrid.Selection.BottomRow; i++)
            {
                DataRowView dr = (DataRowView)TheGrid.Rows[i].DataSource;
                dataFoundation.ImportRow(dr.Row);
            }

            // With nothing selected the method returns after the base call without replacing
            // copyToData.
            if (dataFoundation.Rows.Count <= 0)
                return;
            else
                _TheCopySet.Tables.Add(dataFoundation);

            copyToData = _TheCopySet; //send the dataset vaule to the other gritview 
        }

        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom(dt);
            // Each pasted row is handled in its own try block, so a failure is shown in a message
            // box and the loop moves on to the next row; rows already saved stay saved.
            foreach (DataRow dtr in dt.Tables[0].Rows)
            {
                try
                {
                    string feeSort = dtr[FPrjFetchFeeMainCols.ColFeeSort].ToString().Trim();
                    string newsort = "";
                    // A dot after the first character marks a lower level. Example: "03.02" drops
                    // its last two characters to "03.", the highest two-character suffix among
                    // FeeSort values like "03.%" is read, and if that is "05" the new code becomes
                    // "03.06".
                    if (feeSort.IndexOf(".", 0) > 0)//不是第一层级
                    {
                        string sqlt = "select max(right(replace(FeeSort,' ',''),2)) from dbo.FetchFeeSort where FeeSort like @FeeSort";
                        object rightmaxsortobj = TheModuleFoundation.ExecuteScalar(CommandType.Text, sqlt,
                            new SqlParameter("@FeeSort", feeSort.Remove(feeSort.Length - 2, 2) + "%"));
                        int rightmaxsort = CommonCSharp.Function.ToInt(rightmaxsortobj, -1, false);
                        rightmaxsort++;
                        newsort = feeSort.Remove(feeSort.Length - 2, 2) //取费类别序号+
                            + rightmaxsort.ToString("0#");//类别序号加一
                    }//end 不是第一层级
                    else//是第一层级
                    {
                        // At the top level the new code becomes a child of the pasted one: "03"
                        // with existing children up to "03.04" gives "03.05".
                        string sqlt = "select max(right(replace(FeeSort,' ',''),2)) from dbo.FetchFeeSort where FeeSort like @FeeSort";
                        object rightmaxsortobj = TheModuleFoundation.ExecuteScalar(CommandType.Text, sqlt,
                            new SqlParameter("@FeeSort", feeSort + ".%"));
                        int rightmaxsort = CommonCSharp.Function.ToInt(rightmaxsortobj, -1, false);
                        rightmaxsort++;
                        newsort = feeSort + "." + rightmaxsort.ToString("0#");
                    }//end 第一层级
                    dtr[FPrjFetchFeeMainCols.ColFeeSort] = newsort;

                    // Saves the row as an added row; the first returned parameter holds the new
                    // FeeSortID used as the target of the detail copy below.
                    System.Collections.IList pas = this.UpdateData(true, dtr, DataRowState.Added);
                    SqlParameter para = (SqlParameter)pas[0];
                    // Copies every FetchFee line of the source sort under the new id, keeping tree
                    // code, user code, name, unit, base, rate and print flag.
                    string sql = "INSERT INTO dbo.FetchFee "
                        + "(FeeSortID, TreeCode, UserCode, Name,"
                        + " Unit, CalBase, Fee, IsShow) "
                        + " SELECT @NewFeeSortID"
                        + " AS Expr1, TreeCode, UserCode, Name,"
                        + " Unit, CalBase, Fee,"
                        + " IsShow FROM dbo.FetchFee"
                        + " WHERE (FeeSortID = @OldFeeSortID)";
                    TheModuleFoundation.ExecuteNonQuery( System.Data.CommandType.Text, sql,
                        new SqlParameter("@NewFeeSortID", para.Value),
                        new SqlParameter("@OldFeeSortID", dtr[FPrjFetchFeeMainCols.ColFeeSortID]));
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message);
                }
            }//end foreach 
        }

    }
}
