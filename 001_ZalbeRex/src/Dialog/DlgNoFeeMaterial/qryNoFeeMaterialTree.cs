/*
 * Builds the SQL commands and grid event handling for a tree grid of non-fee materials tied to one
 * ration id. The select command reads that id from the grid's UserData into a field, and the
 * insert hook and the recompute call both reuse it. So the field holds -1 until a select has run.
 * Insert, update and delete each call a stored procedure, with parameters taken from the row.
 * After an edit, delete or node level change, the server-side compute procedure runs for the same
 * id, and the grid then refreshes through UpdateData.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;


namespace ZalbeRex.Dialog.DlgNoFeeMaterial
{
    /// <summary>
    /// Data column indexes before the grid's fixed columns are added; grid code adds ColFixed, so
    /// with ColFixed of 1 the price column is grid column 6.
    /// </summary>
    public class PrjNoFeeMaterialTreeCols
    {
		public static readonly int TreeID=0;
		public static readonly int TreeCode=1;
		public static readonly int rationid=2;
		public static readonly int Name=3;
		public static readonly int amount=4;
		public static readonly int price=5;
		public static readonly int total=6;
		public static readonly int memo=7 ;
    }
	
	public class PrjNoFeeMaterial:PrjDataAccess
	{
        /// <summary>
        /// Set only in Get_SelectCommand and read by OnBeforeInsertFromUI and computeNoFeeMaterial;
        /// it stays -1 until a select has run.
        /// </summary>
        int rationid = -1;
 		public PrjNoFeeMaterial()	
		{	
			// The caption segments follow the same order as the PrjNoFeeMaterialTreeCols indexes,
			// eight in all.
			GridCaption="TreeID|TreeCode|rationid|名称|数量|价格|合计|备注" ;
		
			// Tells the base class which columns hold the tree code and the row ID.
			m_ColIdex=new ColIdexs();
			m_ColIdex.TreeCode =PrjNoFeeMaterialTreeCols.TreeCode;
			m_ColIdex.ID= PrjNoFeeMaterialTreeCols.TreeID;

		}        


        public override SqlCommand Get_SelectCommand(Object row)
		{
		    SqlCommand myCommand = new SqlCommand();
			myCommand.Connection =m_Connection ;
			myCommand .CommandType=CommandType.Text;
		    // A UserData value that ToInt cannot turn into a number gives -1, and the select then
		    // runs with -1.
		    rationid=CommonCSharp.Function.ToInt(TheGrid.UserData,-1);
            // The id is joined into the text as an integer literal, not passed as a parameter.
            myCommand.CommandText ="Exec DBO.GS_PriceNoFeeMaterial_select " + rationid.ToString();
			return myCommand;
		}
		public override SqlCommand Get_InsertCommand(Object row)
		{
			SqlCommand myCommand = new SqlCommand();
			
			myCommand.Connection =m_Connection ;
			myCommand .CommandType=CommandType.StoredProcedure;
            myCommand.CommandText = "DBO.GS_PriceNoFeeMaterial_insert";
            // Each parameter built from the row is added in order; a zero-length array adds none.
            SqlParameter[] ColParameter = ZalbeRex.Static.ParameterDefine.get_insert_PriceNoFeeMaterial(row);
            for (int i = 0; i < ColParameter.Length; i++)
                myCommand.Parameters.Add(ColParameter[i]);

			return myCommand;
			
		}

		public override SqlCommand Get_UpdateCommand(Object row)
		{
			SqlCommand myCommand = new SqlCommand();
			myCommand.Connection =m_Connection ;
			myCommand .CommandType=CommandType.StoredProcedure;
            myCommand.CommandText = "DBO.GS_PriceNoFeeMaterial_Update";
            SqlParameter[] ColParameter = ZalbeRex.Static.ParameterDefine.get_UPDATE_PriceNoFeeMaterial(row);
            for (int i = 0; i < ColParameter.Length; i++)
                myCommand.Parameters.Add(ColParameter[i]);
			return myCommand;

		}	

		public override SqlCommand Get_DeleteCommand(Object row)
		{   
            SqlCommand myCommand = new SqlCommand();
            myCommand.Connection = m_Connection;
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.CommandText = "DBO.GS_PriceNoFeeMaterial_Delete";
            SqlParameter[] ColParameter = ZalbeRex.Static.ParameterDefine.get_delete_PriceNoFeeMaterial(row);
            for (int i = 0; i < ColParameter.Length; i++)
                myCommand.Parameters.Add(ColParameter[i]);
            return myCommand;
		}
        #region 插入产品时优先赋值


        public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
        {
            // Stamps the current ration id on both the grid row and the data row, each only if it
            // is not null.
            if (_gridRow != null)
                _gridRow[colFixed + PrjNoFeeMaterialTreeCols.rationid] = rationid;
            if (dRow != null)
                dRow[PrjNoFeeMaterialTreeCols.rationid] = rationid;
        }
        #endregion

        public override int DataColFrozen
        {
            get
            {
                // One data column stays frozen while the grid scrolls sideways.
                return 1;
            }
        }

        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            // Total is never edited by hand; AfterEdit sets it.
            if (e.Col == grid.ColFixed + PrjNoFeeMaterialTreeCols.total)
                e.Cancel = true;
            // Price and amount can be edited only on leaf nodes, so parent rows keep whatever
            // values are loaded or computed for them.
            if(e.Col==grid.ColFixed + PrjNoFeeMaterialTreeCols.price|| e.Col==grid.ColFixed + PrjNoFeeMaterialTreeCols.amount)
                if (!ZalbeRex.Function.TreeFunction.NodeIsLeaf(grid.Rows[e.Row].Node))
                    e.Cancel = true;
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
            if (e.Col == grid.ColFixed + PrjNoFeeMaterialTreeCols.price || e.Col == grid.ColFixed + PrjNoFeeMaterialTreeCols.amount||e.Col==grid.ColFixed + PrjNoFeeMaterialTreeCols.total)
                if (System.Math.Abs(CommonCSharp.Function.ToDouble(grid[e.Row, e.Col],0)) < 0.000001)
                    e.Text = "";
        }

        public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.AfterEdit(grid, e);
            if (e.Col == grid.ColFixed + PrjNoFeeMaterialTreeCols.price || e.Col == grid.ColFixed + PrjNoFeeMaterialTreeCols.amount)
            {
                // Saves the current row so the cursor can return to it after the refresh.
                int row = TheGrid.Row;
                // Sets total from Multi of this row's price and amount.
                grid[e.Row, grid.ColFixed + PrjNoFeeMaterialTreeCols.total, true] = CommonCSharp.Function.Multi(grid[e.Row, grid.ColFixed + PrjNoFeeMaterialTreeCols.price], grid[e.Row, grid.ColFixed + PrjNoFeeMaterialTreeCols.amount]);
                // Runs the server compute before UpdateData so the refresh shows the recomputed
                // values.
                computeNoFeeMaterial();
                grid.UpdateData(true, null, null);
                TheGrid.Row = row;
            }
        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)
        {
            base.OnAfterDeleteRows(grid, row);
            // Deleting rows, like upgrading or degrading a node, changes the tree and so runs the
            // same compute and refresh.
            computeNoFeeMaterial();
            grid.UpdateData(true, null,null);
        }

        public override void OnAfterNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
        {
            base.OnAfterNodeDegrade(grid, e);
            computeNoFeeMaterial();
            grid.UpdateData(true, null, null);
        }

        public override void OnAfterNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)
        {
            base.OnAfterNodeUpgrade(grid, e);
            computeNoFeeMaterial();
            grid.UpdateData(true, null, null);
        }
        public void computeNoFeeMaterial()
        {
            // Runs as plain text for the id read by the last select, or -1 if no select has run.
            TheModule.ExecuteNonQuery(CommandType.Text, " exec Gs_PrjPriceNoFeeMaterial_Compute " + rationid.ToString());
        }
	}
}
