/*
 * Defines the column positions of the price list and two grid lists built on `PrjDataAccess`.
 * `ListPrice` loads prices through a stored procedure, blocks every edit, shows fee sorts through
 * a data map and can move the current row to a given `PriceID`. `PrjStepConstructAndMove` adapts
 * `BasePrjStepGys` to one list type. It stamps new rows with that type, protects two fixed rows
 * and locks amounts and prices on the top two levels. It also turns tree-ID placeholders in
 * formulas into values and swaps the two sums it returns.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using System.Data.OleDb;
using System.Text.RegularExpressions;
using System.Windows.Forms; 

namespace ZalbeRex.PrjStepGys
{
	/// <summary>
	/// 单价汇编清单的列序号
	/// </summary>
	public class PrjPricelistCols
	{
		/// <summary>
		/// These indexes are added to the fixed column count and must follow the order of
		/// `GridCaption` in `ListPrice`.
		/// </summary>
		public static readonly int allowEdit = 0;
		public static readonly int SmallOrder = 1;
		public static readonly int PriceID = 2;
		public static readonly int PriceCode = 3;
		public static readonly int Name = 4;
		public static readonly int Unit = 5;
		public static readonly int Price = 6;
		public static readonly int FeeSortID = 7;
		public static readonly int ConstructPlan = 8;
		public static readonly int ManualNum = 9;
		public static readonly int MaterialNum = 10;
		public static readonly int MachineNum = 11;
		public static readonly int PriceSort = 12;
		public static readonly int UserName = 13;
		public PrjPricelistCols()
		{ }
	}

	/// <summary>
	/// 单价汇编清单（只读）
	/// </summary>
	public class ListPrice : PrjDataAccess
	{
		public ListPrice()
		{
			GridCaption = 
				"allowedit|" +
				"SmallOrder|"+
					"PriceID|" +
					"编号|" +
					"名称|" +
					"单位|" +
					"单价|" +
					"取费类别|" +
					"ConstructPlan|" +
					"ManualNum|" +
					"MaterialNum|" +
					"MachineNum|" +
					"priceType|" +
				"UserName";
		}
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText =  "GS_ProjPrice_Select_forList" ;
			// The parameters built for `row` are added in the order they are returned.
			SqlParameter[] para = ParameterDefine.get_SELECT_Price(row);

			for (int i = 0; i<para.Length; i++)
				cmd.Parameters.Add(para[i]);
			return cmd;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			//不能编辑该清单
			e.Cancel = true;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);

			// 取费类别
			FetchFeeSort fetch =new FetchFeeSort(grid.PrjDataAccess.TheModule) ;
			// The data map makes stored fee-sort IDs show as their text; only its keys have to
			// match the cell values.
			grid.Cols[grid.Cols.Fixed + PrjPricelistCols.FeeSortID].DataMap = fetch.dic;
			grid.Cols[grid.Cols.Fixed + PrjPricelistCols.FeeSortID].TextAlign = TextAlignEnum.LeftCenter;
		}

		/// <summary>
		/// Scans column `ColFixed+2`, the `PriceID` column, using `Equals`, so the boxed types must
		/// match. When no row matches, `Row` is set to -1 to clear the current row, and any
		/// exception is ignored.
		/// </summary>
		public void OnPriceGridSelChanged(object PriceID)
		{
			try
			{
				bool findPriceID = false;

				for(int iRow = this.TheGrid.Rows.Fixed; iRow < this.TheGrid.Rows.Count;iRow ++)
				{
					object PriceID2 = this.TheGrid[iRow, this.TheGrid.ColFixed + 2];
					if (PriceID2.Equals(PriceID) )
					{
						this.TheGrid.Row = iRow;
						findPriceID = true;
						break;
					}
				}
				if (!findPriceID)
					this.TheGrid.Row = -1;
			}
			catch(Exception ex)
			{
				ex.ToString();
			}
		}
	}

	/// <summary>
	/// 施工及转移费用清单
	/// </summary>
	public class PrjStepConstructAndMove : BasePrjStepGys
	{
		public PrjStepConstructAndMove()
		{
			GridCaption =
				"SortID|TreeID|TreeCode|编号|名称|selfnumber|单位|数量|Amount|colFixturePrice|PriceID|单价|" +
				"colFixtureTotal|合计(万元)|EngineeType|备注|IsMainFixture|pricecode|IsSum|DriveFeeID|assort";
		}
		public override int SortID
		{ get { return ZalbeRex.Static.EngineeListType.ConstructAndMove; } }

		/// <summary>
		/// 设置新行记录的清单类别
		/// </summary>
		/// <param name="dRow">新行记录</param>
		public override void OnBeforeInsertFromUI(DataRow dRow, Row _gridRow , int colFixed, Row parentGridRow, int parentColFixed,object UserData )
		{
			base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed, UserData);
			// Runs after the base setup so this list's `SortID` always wins.
			dRow[PrjStepGysCols.colSortID]= ZalbeRex.Static.EngineeListType.ConstructAndMove; 
		}

		/// <summary>
		/// 操作删除前,不能删除第1-2行数据
		/// </summary>
		/// <param name="row">操作的行号</param>
		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			base.OnBeforeDelete (grid, row, ref canDelete);
			string strText =((object)grid[row, grid.ColFixed + PrjStepGysCols.colTreeCode]).ToString();
			// Only these two tree codes are protected. `canDelete` is set on both paths, so this
			// decides regardless of the base result.
			if(strText == "00010002" || strText =="00010001")
			{
				MessageBox.Show("固定行数据，不能删除！", "提示",MessageBoxButtons.OK, MessageBoxIcon.Information);
				canDelete = false;
			}
			else
				canDelete = true;
		}

		public override void OnAfterDeleteRows(BaseGrid grid, int row)
		{
			base.OnAfterDeleteRows (grid, row);
			// Refreshes the grid's data once the rows are gone.
			grid.UpdateData(true, null, null);
		}

		/// <summary>
		/// 将临建费公式中的属性转化成生成造价	
		/// </summary>
		/// <param name="calBase">计算公式</param>
		protected override bool ParseFormulaTreeID2Value(ref string calBase)
		{
			try
			{
				string[] regKind = CustomFormula.GysFormula.ValueKindReg;

				for (int i = 0; i<regKind.Length; i++)
				{
					int ValueType = 0;		//默认建安费

					if (-1 != regKind[i].IndexOf("数量"))
						ValueType = 2;
					else if (-1 != regKind[i].IndexOf("设备费"))
						ValueType = 1;

					Regex regex = new Regex(regKind[i], RegexOptions.Compiled);
					MatchCollection matches = regex.Matches(calBase);
					for (int matchIndex = matches.Count - 1; matchIndex >= 0; matchIndex --)
					{
						string replace = matches[matchIndex].Value;

						// Example: a match starting "{3, 5}" keeps the text up to the first "}"
						// and splits it into 3 and 5, giving "(a+b)" with each tree ID's value.
						replace = replace.Substring(0, replace.IndexOf("}") + 1);
						replace = replace.Replace("{", "").Replace("}", "");
						string[] treeIDs = replace.Split(',');
						replace = "(";
						for (int j = 0; j < treeIDs.Length; j ++)
						{
							if(ValueType ==0)
							replace += FixtureFee[(object)treeIDs[j].Trim()].ToString();
							else if( ValueType ==2)
								replace += FeeForAmount[ treeIDs[j].Trim()].ToString();
								else
								replace += PricesFee[(object)treeIDs[j].Trim()].ToString();
							replace += "+";
						}
						replace = replace.Substring(0, replace.Length -1) + ")";

						calBase = CommonCSharp.Function.ReplaceStringRange(calBase, replace, matches[matchIndex].Index, matches[matchIndex].Length);
					}
				}

				return true;
			}
			catch(Exception ex)
			{
				ex.ToString();
				return false;
			}
		}

		/// <summary>
		/// 检查是否可以编辑(前两级节点的数量、计算基数和单价不能编辑)
		/// </summary>
		/// <param name="e">编辑的行列值</param>
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);

			// Rows at `Node` level 0 or 1 cannot have their amount, calculation base or price
			// edited.
			int level = grid.Rows[e.Row].Node.Level;

			if (level <= 1)
				if (e.Col == TheGrid.ColFixed + PrjStepGysCols.colAmount| e.Col ==TheGrid.ColFixed + PrjStepGysCols.colCalBase
					|  e.Col == TheGrid.ColFixed + PrjStepGysCols.colPrice)
					e.Cancel = true;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
			// 联动备注
			TheGrid.Cols[colCalBase].ComboList ="";
			
			// 填充枢纽和水库
			if (TheGlobalRationSort.ID == 100)
				TheGrid.Cols[TheGrid.ColFixed + PrjStepGysCols.colMemo].ComboList =
					"||{水库}|{枢纽}";
			else if(TheGlobalRationSort.ID == 200)
				TheGrid.Cols[TheGrid.ColFixed + PrjStepGysCols.colMemo].ComboList =
					"||{水库}|{枢纽}|{水库}{农村}|{枢纽}{农村}";
		}

		protected override bool CalcluteSumOfAbove(int row,ref double Amount,ref double FixAmount, ref double AmountTotal)
		{
    
			bool blActor=base.CalcluteSumOfAbove (row,ref Amount,ref FixAmount, ref AmountTotal);
			 

			// 交换下，因为不需要计算安装工程
			double dTemp  = Amount ;
			// After the swap, the caller gets the fixture total in `Amount` and the base amount in
			// `FixAmount`.
			Amount  = FixAmount ;
			FixAmount = dTemp;
			return blActor;
		}

		public override void UpdateCommandsStatus()
		{
			base.UpdateCommandsStatus();
		}
	}
}
