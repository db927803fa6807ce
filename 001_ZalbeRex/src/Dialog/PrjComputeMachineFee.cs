/*
 * Shows machine first-class cost rows in a grid, loading them through a parameterless select
 * procedure and saving each row through an update procedure whose parameters are built from that
 * row. The grid hooks work as a set: OnBeforeEdit blocks editing of identity and derived columns,
 * OnBeforeShowGrid shades the derived ones, OnDrawOwnerCell blanks near-zero values, and AfterEdit
 * recomputes the derived costs from the row's inputs. showsingle and showAll switch the first
 * table's default view between one code and every row.
 */
using System ;
using System.Data ;
using System.Data.SqlClient ;
using System.Drawing ;
using System.Windows.Forms ;
using ZalbeRex.Dialog ;
using ZalbeRex.Static ;

namespace ZalbeRex.Dialog
{
	public class PrjComputeMachineFee : PrjDataAccess
	{
		/// <summary>
		/// Code used by showsingle as its filter value; with the empty default only rows whose
		/// gljcode is empty stay visible.
		/// </summary>
		public string _gljcode = "";
		/// <summary>
		/// Constructor
		/// </summary>		
		public PrjComputeMachineFee()
		{
			// Pipe-separated captions, one per displayed column, beginning with the id column.
			this.GridCaption="id|代号|名称|价格|残值率|使用年限|年工作台时|寿命台时|基本折旧费|修理费|大修理次数|一次大修理费率|经常修理费率|替换设备费|替换设备费率|安拆费|安拆费费率|一类费用";
		}


		
		/// <summary>
		/// The row argument is not used; the procedure gets no parameters, so one call loads every
		/// row.
		/// </summary>
		public override SqlCommand Get_SelectCommand( object row )
		{
			SqlCommand cmd      =   new SqlCommand();
			cmd.Connection      =   m_Connection;
			cmd.CommandType     =   CommandType.StoredProcedure;
			cmd.CommandText = "GS_PriceMachineFirstFee_Select";
			return cmd;
		}

		public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
		{
			base.OnDrawOwnerCell(grid, e);
			try
			{
				// Only columns from price onward are checked, counted past the fixed columns; code
				// and name text is drawn as is.
				if (e.Col >= grid.ColFixed+PrjComputeMachineFeeCol.price)
				{
					double tempValue = 0;

					try
					{
						// Text that does not parse leaves tempValue at 0, so such a cell is also
						// drawn blank.
						tempValue = double.Parse(grid[e.Row,e.Col].ToString() );
					}
					catch(Exception exc)
					{
					}
					// Values within 1e-7 of zero are shown empty; only the drawn text changes, not
					// the cell value.
					if(Math.Abs(tempValue)<0.0000001)
						e.Text = "";;
				}
			}
			catch(Exception exc)
			{
			}
		}


		public override SqlCommand Get_UpdateCommand(object row)
		{

			SqlCommand cmd =new SqlCommand();
			cmd.Connection =m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;

			cmd.CommandText ="[DBO].[GS_PriceMachineFirstFee_Update]".Trim();
			// Parameters come from the edited row and are added in the order returned.
			SqlParameter[] parameters = ParameterDefine.get_UPDATE_Machine_firstFee(row);
			for(int index=0;index<parameters.Length;index++)
				cmd.Parameters.Add(parameters[index]);

			return cmd;
		}

		
		/// <summary>
		/// Code, name and the six computed columns reject editing, so AfterEdit is the only path
		/// that fills the computed ones.
		/// </summary>
		public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);

			//代号初始值不可修改， 也不允许修改
			if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.gljcode)
				e.Cancel = true;
			//施工机械名称不可修改
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.name)
				e.Cancel = true;
				//寿命台时,不可修改
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.LifeWorkTime)
				e.Cancel= true;
				//基本折旧费。计算生成
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.BaseUsedOldFee)
				e.Cancel= true;
				//修理费。计算生成
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.RepariFee)
				e.Cancel= true;
				//替换设备费。不可编辑
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.ChangeMachineFee)
				e.Cancel= true;
				//安拆费。不能编辑
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.FixAndUnFixFee)
				e.Cancel= true;
				//一类费用。不可编辑
			else if(e.Col == grid.ColFixed+PrjComputeMachineFeeCol.FirstFee)
				e.Cancel= true;
		}

		/// <summary>
		///   // 设置单元格的背景色
		/// </summary>
		/// <param name="grid"></param>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			// The shaded set is the computed columns that OnBeforeEdit blocks; code and name are
			// blocked but not shaded.
			base.OnBeforeShowGrid(grid);

			//寿命台时。不可编辑
			grid.Cols[grid.ColFixed+PrjComputeMachineFeeCol.LifeWorkTime].Style.BackColor=SystemColors.Info;	
			//基本折旧费。自动填写
			grid.Cols[grid.ColFixed+PrjComputeMachineFeeCol.BaseUsedOldFee].Style.BackColor=SystemColors.Info;	
			//修理费。自动填写
			grid.Cols[grid.ColFixed+PrjComputeMachineFeeCol.RepariFee].Style.BackColor=SystemColors.Info;	
			//替换设备费。自动填写
			grid.Cols[grid.ColFixed+PrjComputeMachineFeeCol.ChangeMachineFee].Style.BackColor=SystemColors.Info;	
			//安拆费。计算生成
			grid.Cols[grid.ColFixed+PrjComputeMachineFeeCol.FixAndUnFixFee].Style.BackColor=SystemColors.Info;
			//一类费用。计算生成
			grid.Cols[grid.ColFixed+PrjComputeMachineFeeCol.FirstFee].Style.BackColor=SystemColors.Info;
		}
		/// <summary>
		///  自动计算相关费用
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="e"></param>
		public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// Runs after any edit in the row and recomputes the whole row from its current inputs,
			// not just the edited cell.
			base.AfterEdit (grid, e);
			
			double price = 0;					//价格
			double usedOldPercent = 0;			// 残值率  
			double yearUsed = 0;				// 使用年限
			double WorkTimePerYear = 0;			// 年工作台时
			double LifeWorkTime = 0;			// 寿命台时  = 年工作台时 * 使用年限
			double BaseUsedOldFee = 0;			// 基本折旧费  = 价格 * (1- 残值率(%))/寿命台时
			double RepariFee = 0;				// 修理费 = 价格 * 大修理次数 * 一次大修理费率(%) / 寿命台时 + 基本折旧费 * 经常修理费率(%)
			double BigRepairTimes = 0;			// 大修理次数
			double RepairFeePercentOnetime = 0;	// 一次大修理费率
			double RepairFeePercentAllTime = 0;	// 经常修理费率
			double ChangeMachineFee = 0;		// 替换设备费  = 基本折旧费 * 替换设备费率(%)
			double ChangeMachineFeePercent = 0; // 替换设备费率
			double FixAndUnFixFee = 0;			// 安拆费  = 基本折旧费 * 安拆费费率
			double FixAndUnFixFeePercent = 0;	// 安拆费费率
			double FirstFee = 0;				// 一类费用  = 基本折旧费 + 修理费+ 安拆费 + 替换设备费


			// Each read parses the cell text; an empty or non-numeric cell in any of these
			// columns is read as 0.
			price					= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.price]);
			usedOldPercent			= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.usedOldPercent])  ;
			// Service years are parsed as a number, so a value with decimals is kept as
			// entered.
			yearUsed				= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.yearUsed]);
			WorkTimePerYear			= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.WorkTimePerYear]);
			LifeWorkTime			= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.LifeWorkTime]);
			BaseUsedOldFee			= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.BaseUsedOldFee]);
			RepariFee				= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.RepariFee]);
			BigRepairTimes			= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.BigRepairTimes]);
			RepairFeePercentOnetime	= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.RepairFeePercentOnetime]);
			RepairFeePercentAllTime	= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.RepairFeePercentAllTime]);
			ChangeMachineFee		= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.ChangeMachineFee]);
			ChangeMachineFeePercent = ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.ChangeMachineFeePercent]);
			FixAndUnFixFee			= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.FixAndUnFixFee]);
			FixAndUnFixFeePercent	= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.FixAndUnFixFeePercent]);
			FirstFee				= ParseCell(grid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.FirstFee]);

			// Example: 1000 hours per year over 10 years gives 10000.
			LifeWorkTime = Math.Round(WorkTimePerYear * yearUsed, 4);

			// With no life hours, any of the division-based fees would divide by zero, so the fees
			// keep the values read from their cells and only LifeWorkTime is written as 0.
			if(LifeWorkTime > 0)
			{
				// Example: price 100000 with residual rate 5 and 10000 life hours gives 100000 *
				// 0.95 / 10000 = 9.5.
				BaseUsedOldFee = Math.Round(price * (1.0 - usedOldPercent / 100.0) / LifeWorkTime, 4) ;
				// Example: 2 overhauls at 3 percent give 100000 * 2 * 0.03 / 10000 = 0.6, plus 9.5
				// * 50 percent = 4.75, so 5.35.
				RepariFee = Math.Round(price * BigRepairTimes * RepairFeePercentOnetime / 100.0 / LifeWorkTime + BaseUsedOldFee * RepairFeePercentAllTime / 100.0 , 4) ;
				// Example: a rate of 10 on a base of 9.5 gives 0.95.
				ChangeMachineFee = Math.Round(BaseUsedOldFee * ChangeMachineFeePercent / 100.0, 4);
				FixAndUnFixFee = Math.Round(BaseUsedOldFee * FixAndUnFixFeePercent / 100.0, 4);
				// Example: 9.5 + 5.35 + 0.95 + 0 = 15.8, each term already rounded to four places.
				FirstFee = Math.Round(BaseUsedOldFee + RepariFee + ChangeMachineFee + FixAndUnFixFee, 4);
			}
				
			// Results are written through TheGrid, not the grid argument, and all six are written
			// even when LifeWorkTime was 0.
			TheGrid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.BaseUsedOldFee, true] = BaseUsedOldFee;
			TheGrid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.RepariFee, true] = RepariFee;
			TheGrid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.ChangeMachineFee, true] = ChangeMachineFee;
			TheGrid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.FixAndUnFixFee, true] = FixAndUnFixFee;
			TheGrid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.FirstFee, true] = FirstFee;
			TheGrid[e.Row, grid.ColFixed+PrjComputeMachineFeeCol.LifeWorkTime, true] = LifeWorkTime;
		}
		
		/// <summary>
		/// Null, or text that double.TryParse rejects under the current culture, yields 0 instead
		/// of an exception.
		/// </summary>
		private static double ParseCell(object value)
		{
			double result;
			if (value != null && double.TryParse(value.ToString(), out result))
				return result;
			return 0;
		}

		/// <summary>
		/// showsing the filter
		/// </summary>
		public void showsingle()
		{
			// Single quotes are doubled so the code stays one string literal in the filter
			// expression; a null code filters as empty.
			this._set.Tables[0].DefaultView.RowFilter="gljcode ='"+(_gljcode ?? "").Replace("'", "''")+"'";
		}
		/// <summary>
		/// 显示全部记录
		/// </summary>
		public void showAll()
		{
			// An empty filter shows every row of the first table again.
			this._set.Tables[0].DefaultView.RowFilter ="";
		}
	}
}
