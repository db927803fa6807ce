/*
 * Manages the composition grid under a material detail row, which lists sub-materials with their
 * unit price and percentage share, stored through the GS_MaterialComp stored procedures. The Add
 * button opens the shared DlgInsertDetail dialog to pick sub-materials from the tree node selected
 * in the grandparent grid. After a batch insert, an edit or a row delete, the parent row's price
 * is recomputed in the database as the percentage-weighted sum of the sub-materials' prices.
 */
using System;
using System.Data;
using System.Text;
using C1.Win.C1FlexGrid;
using System.Data.SqlClient;
using ZalbeRex.Dialog;
namespace ZalbeRex.PrjMaterialCal
{
	/// <summary>
	/// Column offsets relative to grid.ColFixed, matching the six headers set in the constructor.
	/// </summary>
	public class PrjMaterialCompCols
	{
		public static int ColGLjCode = 0;
		public static int ColdetailGLjCode = 1;
		public static int ColName = 2;
		public static int ColUnit = 3;
		public static int Colprice = 4;
		public static int ColNumPercent = 5;
		public PrjMaterialCompCols()
		{
		}
	}
	/// <summary>
	/// Summary description for PrjMaterialComp.
	/// </summary>
	public class PrjMaterialComp : PrjDataAccess
	{
		public PrjMaterialComp() 
		{
			this.GridCaption = "gljcodeComp|材料代号|名称|单位|单价|比例(%)";
		}

		/// <summary>
		/// The four command builders each bind one GS_MaterialComp stored procedure on
		/// m_Connection, with parameters from the matching ParameterDefine method.
		/// </summary>
		public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[DBO].[GS_MaterialComp_Select]".Trim();
			SqlParameter[] paras = ZalbeRex.Static.ParameterDefine.get_SELECT_MATERIALCOMP(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_InsertCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[DBO].[GS_MaterialComp_Insert]".Trim();
			SqlParameter[] paras = ZalbeRex.Static.ParameterDefine.get_INSERT_MATERIALCOMP(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override System.Data.SqlClient.SqlCommand Get_DeleteCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[DBO].[GS_MaterialComp_Delete]".Trim();
			SqlParameter[] paras = ZalbeRex.Static.ParameterDefine.get_DELETE_MATERIALCOMP(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd; 
		}
	//更新选用的子材料方式

		public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			 
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[DBO].[GS_MaterialComp_Update]".Trim();
			SqlParameter[] paras = ZalbeRex.Static.ParameterDefine.get_UPDATE_MATERIALCOMP(row);
			for(int i=0;i<paras.Length;i++)
			{
				cmd.Parameters.Add(paras[i]);
			}
			return cmd;
		}

		public override void OnParentGrid_SelChange(BaseGrid parendGrid,BaseGrid theGrid)
		{
			if( parendGrid == null )
				return ;

			// With no valid parent selection the grid is reloaded with a null key. Otherwise the
			// selected detail row's GljCode is the key, and a failure is reported rather than
			// thrown.
			if( parendGrid.Row < parendGrid.Rows.Fixed || parendGrid.Row >= parendGrid.Rows.Count )
				TheGrid.UpdateData(true,null,null);
			else
			{
				Row r = parendGrid.Rows[parendGrid.Row];

				try
				{
					object data = parendGrid[parendGrid.Row,parendGrid.ColFixed + PrjMaterialDetailCols.ColGLjCode];
					TheGrid.UpdateData(true,data,null);
				}
				catch(Exception e)
				{
					ZalbeRex.Function.ExceptionFinction.HandleOtherExption( e ,null);
				}
			}


		}


		public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd,ref string GljCode)
		{
			// batchAdd is set to true before any check, so it stays true even when null is
			// returned for an invalid parent selection or a cancelled dialog.
			batchAdd = true;
			if( grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row > grid.ParentGrid.Rows.Count-1)
				return null;
				
			int parentID;
			// The tree ID comes from the grandparent grid's selected row and filters the dialog to
			// that node as treeid = ID; -1 is passed as ToInt's fallback.
			parentID =CommonCSharp.Function.ToInt(grid.ParentGrid.ParentGrid[grid.ParentGrid.ParentGrid.Row,
								grid.ParentGrid.ParentGrid.ColFixed+(int)PrjMaterialSortCols.ColTreeID].ToString(),-1,false);
			GljCode = grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed + PrjMaterialDetailCols.ColGLjCode].ToString();
			ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail d = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;


			d.PageVisible = Dialog.DlgInsertDetail.ShowPageFlag.Meterial;
			d.Name = "材料";
			d._isComp = true;

			StringBuilder filter = new StringBuilder();
			filter .Length = 0;
			filter.Append("treeid =" + parentID);
			d.m_Filter = filter;
			Dialog.DlgInsertDetail.StructForSelect selectType = new Dialog.DlgInsertDetail.StructForSelect();
			// The selection links PriceMaterialComp rows to the current GljCode, matched against
			// the self-table column named Gljcode.
			selectType.gljCode      = GljCode;
			selectType.selfTableGlJcode = "Gljcode";
			selectType.ISZero		= 0;
			selectType.ISLike       = 1;
			//TableName在一般情况下是进行联合查询的表名 如果为null则表示简单查询的表名
			selectType.TableName    = "PriceMaterialComp";
			selectType.SelectType   = 1;
			// TableColGlj 表示子表的关联字段
			selectType.TableColGlj  = "detailgljcode";
			selectType.SelWhere		= null;
			d.SelectFlag			= selectType;
			d.TheModule = TheModule;
			d.ShowDialog();
			// Only an OK result hands the picked rows back, as TheSelectedTable.
			if( d.DialogResult != System.Windows.Forms.DialogResult.OK )
				return null;
			else
				return d.TheSelectedTable;
		}

		public override void MapCustRow2C1Row(ref Row gridRow, int colFixed, DataRow _row)
		{
			try
			{
			
			// The picked table's columns are read by their Chinese names, with 数量 stored as the
			// percentage. A missing column is reported, and the row's remaining cells stay unset.
			gridRow[colFixed+(int)PrjMaterialCompCols.ColGLjCode] = _row["parentGljCode"];
			gridRow[colFixed+(int)PrjMaterialCompCols.ColdetailGLjCode] = _row["代号"];
			gridRow[colFixed+(int)PrjMaterialCompCols.ColNumPercent] = _row["数量"];
			gridRow[colFixed+(int)PrjMaterialCompCols.ColUnit] = _row["单位"];
			gridRow[colFixed+(int)PrjMaterialCompCols.Colprice] = _row["预算单价"];
			gridRow[colFixed+(int)PrjMaterialCompCols.ColName] = _row["名称"];
			
			}
			catch(Exception e)
			{
				  ZalbeRex.Function.ExceptionFinction.HandleOtherExption( e ,null);
			}

		}

		public override void OnAfterBatchInserted(BaseGrid grid, DataRowCollection custRows)
		{
			// After the base insertion, GS_Material_DeleteComp runs for the parent GljCode, the
			// parent row's formula item is cleared, and the parent price is set from getCompPrice.
			base.OnAfterBatchInserted (grid, custRows);
			BaseGrid parendGrid = grid.ParentGrid;
			string gljCode =parendGrid[parendGrid.Row,parendGrid.ColFixed+ PrjMaterialDetailCols.ColGLjCode].ToString() ;
			SqlParameter[] para = 
				{
					new SqlParameter("@gljcode",SqlDbType.VarChar,20,ParameterDirection.Input,true,0,0,
					"",DataRowVersion.Current,gljCode)
				};
			TheModule.ExecuteNonQuery(CommandType.StoredProcedure,"[DBO].[GS_Material_DeleteComp]",para);
//公式无效
			TheModule.m_PrjMaterialDetail.ClearFormulaItem(parendGrid.Row);
			parendGrid[parendGrid.Row,parendGrid.ColFixed + PrjMaterialDetailCols.ColPrice,true] = getCompPrice(parendGrid);
			
		}

		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
			BaseGrid parendGrid = grid.ParentGrid;
			// Any edit recomputes the parent price; only the percentage column can be edited, as
			// OnBeforeEdit enforces.
			parendGrid[parendGrid.Row,parendGrid.ColFixed + PrjMaterialDetailCols.ColPrice,true] = getCompPrice(parendGrid);
		}

		public override void OnAfterDeleteRows(BaseGrid grid, int row)
		{
			BaseGrid parendGrid = grid.ParentGrid;
			// Deleting rows recomputes the parent price in the same way.
			parendGrid[parendGrid.Row,parendGrid.ColFixed + PrjMaterialDetailCols.ColPrice,true] = getCompPrice(parendGrid);

		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);
			if( e.Col != grid.ColFixed + PrjMaterialCompCols.ColNumPercent)
			{
				e.Cancel = true;
			}
		}
		/// <summary>
		/// Reads the stored composition, so the result reflects what the database holds when this
		/// is called. Example: sub-materials priced 10 at 60% and 20 at 40% give (10*60 +
		/// 20*40)/100 = 14. Single quotes in the code are doubled for the SQL literal.
		/// </summary>
		public double getCompPrice(BaseGrid Parentgrid)
		{
			//用户选择了某一个材料，重新计算此材料的费用
			double price = 0;
			string gljCode = Parentgrid[Parentgrid.Row,Parentgrid.ColFixed+PrjMaterialDetailCols.ColGLjCode].ToString() ;
			//使用连表查询，进行计算
			string sql = "select sum(B.price*A.NumPercent)/100 from DBO.PriceMaterialComp A ,dbo.PriceMaterial B where A.gljcode='" +gljCode.Replace("'","''") +"' and A.detailgljcode=B.gljcode";

			object objPrice = TheModule.ExecuteScalar(CommandType.Text,sql);
			price = CommonCSharp.Function.ToDouble(objPrice.ToString(),0.0,false) ;
			return price;
		}
		public void CheckPercent()
		{

		}

		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus ();
			// Add is enabled only when the parent grid has a valid selection and
			// m_PrjMaterialDetail.isDFS() returns false.
			TheGrid.UIElement.COMM_ADD.Enabled = TheGrid.ParentGrid.IsSelectionValid()&& !TheModule.m_PrjMaterialDetail.isDFS();
		}
	}
}
