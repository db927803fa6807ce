/*
 * Manages the project table of equipment transport and miscellaneous fee rates shown in a grid. It
 * builds the stored-procedure commands that the base data-access class uses to select, update,
 * delete and insert rows, and it handles grid events for editing, new rows and drawing. When a
 * cell is edited on a row that is not marked as hand-computed, AfterEdit first recomputes the
 * combined rail-and-road rate for the four main equipment types from one of two rate tables. It
 * then writes the total rate that ComputeFee derives from that rate and the other percentage
 * columns. Import replays the insert command row by row, and export runs the select procedure
 * against a chosen database.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using ZalbeRex.Static;
using ZalbeRex.Function;
using VersionControl;

namespace ZalbeRex.SBDriveFee
{
	/// <summary>
	/// PrjSBDriveFee:项目设备运杂费数据管理类
	/// </summary>
	public class PrjSBDriveFee : PrjDataAccess
	{
		public PrjSBDriveFee()
		{
			// Sixteen pipe-separated headers, one per column in order. The PrjSBDriveFeeCols
			// indices used below address these columns by position, so the two have to be read
			// together.
			GridCaption = "SBDriveID|编号|设备名称|设备类型|来源地|火车运距|公路运距|" + 
                          "运杂费率|运输保险费率|采购保管费率|大件运输增加费率|折减系数|综合运杂费率|" +
                          "手算|formula|备注";
            // Column 0, the SBDriveID column, is given to the base class as the ID column.
            m_ColIdex = new ColIdexs();
            m_ColIdex.ID = 0;
		}

        /// <summary>
        /// 冻结前部分列
        /// </summary>
        public override int DataColFrozen
        {
            get
            {
                // The two leading data columns stay frozen.
                return 2;
            }
        }
        
        #region 公共方法
        /// <summary>
        /// 获取查询命令
        /// </summary>
        public override SqlCommand Get_SelectCommand(Object row)
		{
			// The select procedure gets no parameters, so the row argument is not used here.
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "GS_GetSBDriveFee_select";
			return cmd;
		}

		/// <summary>
		/// 获取修改命令
		/// </summary>
		public override SqlCommand Get_UpdateCommand(Object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = ("[DBO].[GS_GetSBDriveFee_Update]").Trim();
			// ParameterDefine builds the update parameters from the row, and they are attached in
			// the order it returns them.
			SqlParameter[] param = ParameterDefine.get_UPDATE_SBDriveFee(row);

			for (int i = 0; i < param.Length; i++)
				cmd.Parameters.Add(param[i]);

			return cmd;
		}

		/// <summary>
		/// 获取删除命令
		/// </summary>
		public override SqlCommand Get_DeleteCommand(Object row)
		{
            SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[DBO].[GS_GetSBDriveFee_delete]";
            // Delete parameters come from the row in the same way as for update and insert.
            SqlParameter[] param = ParameterDefine.get_DELETE_SBDriveFee(row);

			for (int i = 0; i < param.Length; i++)
				cmd.Parameters.Add(param[i]);

			return cmd;
		}

		/// <summary>
		/// 获取插入命令
		/// </summary>
		public override SqlCommand Get_InsertCommand(Object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection = m_Connection;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.CommandText = "[DBO].[GS_GetSBDriveFee_Insert]";
			// Insert parameters come from the row. ImportFile also reuses this command for each
			// imported record.
			SqlParameter[] param = ParameterDefine.get_INSERT_SBDriveFee(row);

			for (int i = 0; i < param.Length; i++)
				cmd.Parameters.Add(param[i]);

			return cmd;
		}
        
        /// <summary>
		/// 主Grid编辑前事件处理
		/// </summary>
		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			// Fixed header rows and out-of-range cells are ignored, so the checks below only run
			// on data cells.
			if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
			if (e.Col < 0 || e.Col >= grid.Cols.Count) return;

            // PrjSBDriveFeeCols values are data-column indices. Grid columns are those indices
            // shifted by this fixed-column count.
            int IntColFixed = grid.ColFixed;

			#region 如果是主设备，那么有些列不能被编辑
			// For main equipment the combined rail-and-road rate is computed by AfterEdit, so
			// typing into it is blocked. The type is read from the grid's current row (grid.Row),
			// not from e.Row.
			if (e.Col == IntColFixed + PrjSBDriveFeeCols.coldSBCarAndTrain)
				if (this.GetIsMainSB(grid)) e.Cancel = true;
			#endregion
            
			#region 如果是手算，那么有些列不能被编辑
            // The hand-computed flag must hold text that bool.Parse accepts, "True" or "False" in
            // any case. Other text throws out of this handler. When the flag is true, the
            // distance, rate and formula inputs are locked and only the remaining columns can be
            // edited.
            if  (bool.Parse( grid[e.Row, IntColFixed + PrjSBDriveFeeCols.ColSBisByhand].ToString() ))
                if (e.Col == IntColFixed + PrjSBDriveFeeCols.coldSBCarAndTrain
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBBigAddFee
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBBuyBGFee
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBCarlength
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBDriveBXFee
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBFeeformula
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBnumforFee
                    || e.Col == IntColFixed + PrjSBDriveFeeCols.colSBTrainlength )
                    e.Cancel = true;
			#endregion
        }
        
        
        /// <summary>
        /// Grid编辑后事件处理
        /// </summary>
		public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
		{
            //判定单元格数据有效性
            if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
            // Edits outside the data area do nothing.
            if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
            
			// Hand-computed rows are left alone, so their total rate keeps whatever the user
			// typed.
			if (!bool.Parse( grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.ColSBisByhand].ToString()))
			{
                //非手算状态
				if (GetIsMainSB(grid))//主设备
					if (TheModule.m_PrjProperty.is2014
                        && TheModule.m_PrjProperty.RationSortID == 500)
						grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain, true] = ComputeFeeNoOther2014(grid);
					else
						grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain, true] = ComputeFeeNoOther(grid);
				// Runs for every non-hand-computed row, main equipment or not, and it must come
				// after the rate written above because ComputeFee reads that column back. For a
				// non-main row the rate is whatever the user entered. Example: rate 4, purchase
				// 0.5, insurance 0.3, large-item 0.2, factor 0.9 gives 4.518, which is stored as
				// 4.52.
				grid[e.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBAllFee, true] = System.Math.Round(ComputeFee(grid),2);
			}
		}
        
        
        /// <summary>
		/// 主Grid用户从接口新增行，执行数据行预处理
		/// </summary>
		public override void OnBeforeInsertFromUI(DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
		{
            //如果用户数据为空，返回
            if (dRow == null) return;
            // Values already entered in the grid row are copied into the data row first. The
            // defaults below then overwrite every listed column, including the name and user code.
            if (_gridRow != null) base.MapC1Row2DataRow(_gridRow, dRow, colFixed);
            
            // Numeric fee and distance columns start at zero. OnDrawOwnerCell draws these zeros as
            // blank.
            dRow[PrjSBDriveFeeCols.coldSBCarAndTrain] = 0;
			dRow[PrjSBDriveFeeCols.colSBAllFee] = 0;
            dRow[PrjSBDriveFeeCols.colSBBigAddFee] = 0;                
            dRow[PrjSBDriveFeeCols.colSBBuyBGFee] = 0;                
            dRow[PrjSBDriveFeeCols.colSBCarlength] = 0;            
            dRow[PrjSBDriveFeeCols.colSBDriveBXFee] = 0;
            dRow[PrjSBDriveFeeCols.colSBFeeformula] = "";
            dRow[PrjSBDriveFeeCols.colSBfeeOther] = "";
			// Source and type start at code 1. These are keys into the dictionaries that
			// OnBeforeShowGrid attaches as column DataMaps.
			dRow[PrjSBDriveFeeCols.colSBFrom] = 1;
            // New rows start as not hand-computed.
            dRow[PrjSBDriveFeeCols.ColSBisByhand] = 0;
            dRow[PrjSBDriveFeeCols.colSBName] = "";
            // The reduction factor starts at 1 so the multiplication in ComputeFee does not zero
            // the total. A factor of 1 is drawn blank.
            dRow[PrjSBDriveFeeCols.colSBnumforFee] = 1;
			dRow[PrjSBDriveFeeCols.colSBTrainlength] = 0;
            dRow[PrjSBDriveFeeCols.colSBtype] = 1;
            dRow[PrjSBDriveFeeCols.colSBUserCode] = "";

            // Without a grid row only the data row gets the defaults. Otherwise the same values
            // are mirrored into the grid cells, offset by colFixed.
            if (_gridRow == null) return;
            _gridRow[colFixed + PrjSBDriveFeeCols.coldSBCarAndTrain] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBAllFee] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBBigAddFee] = 0;                
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBBuyBGFee] = 0;                
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBCarlength] = 0;            
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBDriveBXFee] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBFeeformula] = "";
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBfeeOther] = "";
			_gridRow[colFixed + PrjSBDriveFeeCols.colSBFrom] = 1;
            _gridRow[colFixed + PrjSBDriveFeeCols.ColSBisByhand] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBName] = "";
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBnumforFee] = 1;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBTrainlength] = 0;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBtype] = 1;
            _gridRow[colFixed + PrjSBDriveFeeCols.colSBUserCode] = "";
		}

		/// <summary>
		/// Grid在显示之前的属性设置
		/// </summary>
		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			// A null grid is ignored.
			if (grid == null) return;
		
			//设备来源
			SBComeFrom VarSBComeFrom = new SBComeFrom();
            // The source column stores a numeric code. This dictionary's DataMap makes the grid
            // show the mapped text for each code.
            System.Collections.IDictionary IDSBFrom = VarSBComeFrom.dic;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBFrom].DataMap = IDSBFrom;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBFrom].TextAlign = TextAlignEnum.LeftCenter;

			//设备类型
			SBClass VarSBClass = new SBClass();
            // The type column is mapped the same way. GetIsMainSB compares the stored code against
            // SBClass constants, so the map has to keep those codes as keys.
            System.Collections.IDictionary IDSBClass = VarSBClass.dic;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].DataMap = IDSBClass;
            grid.Cols[grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].TextAlign = TextAlignEnum.LeftCenter;
		}

		/// <summary>
		/// 重绘制Grid单元格数据
		/// </summary>
		public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs  e)
		{
			//判定单元格数据有效性
			if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
			// Only data cells are redrawn.
			if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
			
			//去掉单元格中numeric图像0值的显示
			if (e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain 
				|| e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBAllFee
                || e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBigAddFee
                || e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBuyBGFee
                || e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBCarlength
                || e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBDriveBXFee
                || e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBfeeOther
                || e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBTrainlength)
			{
				// A cell that does not parse as a number keeps its normal text, because the
				// exception is swallowed.
				try
				{
					double iCode	= double.Parse(grid[e.Row, e.Col].ToString());
					// Values within 1e-7 of zero are treated as zero and drawn empty. The stored
					// value is not changed.
					if (System.Math.Abs(iCode) < 0.0000001) e.Text = "";
				}
				catch (Exception){}
			}
			//去掉单元格中numeric图像1值的显示
			if (e.Col == grid.Cols.Fixed + PrjSBDriveFeeCols.colSBnumforFee)
			{
				// The reduction factor is hidden when it equals its default of 1, with the same
				// 1e-7 tolerance.
				try
				{
					double iCode	= double.Parse(grid[e.Row, e.Col].ToString());
					if (System.Math.Abs(iCode - 1) < 0.0000001) e.Text = "";
				}
				catch (Exception){}
			}
		}
        #endregion

        #region 私有函数
        /// <summary>
        /// 判断是否是主设备
        /// </summary>
		private bool GetIsMainSB(BaseGrid grid)
		{
			// Reads the equipment type code from the grid's current row. A null grid counts as not
			// main equipment.
			if (grid == null) return false;
			try
			{
				// A type code equal to SLFDJZ, ZBYQdown, ZBYQup or ZFQJ counts as main equipment.
				// These are the same four codes that the rate methods below branch on.
				int intSBClass	= int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].ToString());
                if (intSBClass == SBClass.SLFDJZ
                   || intSBClass == SBClass.ZBYQdown
                   || intSBClass == SBClass.ZBYQup
                   || intSBClass == SBClass.ZFQJ
                   )
                    return true;
                else
                    return false;
			}
			catch (Exception)
			{
				// An empty or non-integer type cell counts as not main equipment.
				return false;
			}
		}

        /// <summary>
        /// 判断是否是国产设备
        /// </summary>
        private bool GetIsmadeinchina(BaseGrid grid)
        {
            // Unlike GetIsMainSB, this check defaults to true: a null grid, an empty cell or a
            // non-integer source all count as domestic.
            if (grid == null) return true;
            try
            {
                // The source code is read from the grid's current row and compared with
                // SBComeFrom.MadeInchina.
                int intSBOrigin = int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBFrom].ToString());
                if (intSBOrigin == SBComeFrom.MadeInchina) return true;
                else return false;
            }
            catch (Exception)
            {
                return true;
            }
        }
        
        /// <summary>
        /// 和清单规范冲突，请大家注意！！！
        /// 这里按水规院的规定计算综合费率，不计算辅助材料费用
        /// </summary>
		private double ComputeFeeNoOther(BaseGrid grid)
		{
			// Returns the rail fee plus the road fee from the MainSBDriveFeeCompute table for the
			// current row. Any equipment type other than the four main ones returns 0.
			double Temp_Fee			= 0;
            double Temp_Trainlength	= 0;
            double Temp_carlength   = 0;
            double Temp_TrainFee	= 0;
            double Temp_carFee      = 0;
			double Temp_TrainAddFee	= 0;
			double Temp_carAddFee	= 0;
			bool Temp_isZero		= false;
			try
			{
				// A road distance that cannot be parsed is treated as 0, which gives no road fee.
				Temp_carlength = Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBCarlength].ToString());	
			}
			catch (Exception)
			{
				Temp_carlength = 0;
			}
			try
			{
				// A rail distance that cannot be parsed is treated as 0. That marks the row as
				// having no rail leg, and the road fee changes because of it.
				Temp_Trainlength = Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBTrainlength].ToString());	
			}
			catch (Exception)
			{
				Temp_Trainlength = 0;
			}
			try
			{
				// If the type cell does not parse, the catch at the end leaves both fees at 0 and
				// the method returns 0.
				int Temp_Mytype	= int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].ToString());

				// Counts the extra rail distance steps beyond the base distance. Round plus the
				// increment act as a ceiling for positive values. For example, with a base of 100
				// and a step of 50, a distance of 210 gives 2.2, Round gives 2, and since 2.2 > 2
				// the count becomes 3. A value of 2.5 rounds to even 2 and is also bumped to 3.
				double Temp_TFeex = (Temp_Trainlength - MainSBDriveFeeCompute.TranFeeBaseDis)/ MainSBDriveFeeCompute.TranFeeAddBaseDis;
				double b  = System.Math.Round(Temp_TFeex);
				if (Temp_TFeex > b) b++;
				// Road distance steps use the same ceiling method with the road base and step.
				// Below the base the count is negative, but it is only used in branches where the
				// distance is above the base.
				double Temp_CFeex = (Temp_carlength - MainSBDriveFeeCompute.carFeeBaseDis)/MainSBDriveFeeCompute.carFeeAddDis;
				double Temp_CFBase = System.Math.Round(Temp_CFeex);
				if (Temp_CFeex > Temp_CFBase) Temp_CFBase++;


				// Each main type repeats the same rule with its own constants. Rail: 0 distance
				// gives no fee; up to and including the base gives the flat base fee; above the
				// base adds the per-step fee times the step count.
				if (Temp_Mytype == SBClass.SLFDJZ)
				{
                    // A rail distance within 1e-7 of zero means no rail leg. Temp_isZero records
                    // this before the road fee is computed, so the rail block must run first.
                    if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
                    {
                        Temp_TrainFee = 0;
                        Temp_isZero = true;
                    }
                    else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001
                             || Temp_Trainlength < MainSBDriveFeeCompute.TranFeeBaseDis)
                        Temp_TrainFee = MainSBDriveFeeCompute.SLFDJZ.TranFeeBase;
                    else
                    {
						Temp_TrainAddFee = MainSBDriveFeeCompute.SLFDJZ.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute.SLFDJZ.TranFeeBase + Temp_TrainAddFee;
					}

					// Road: 0 distance gives no fee; up to and including the base gives the flat
					// base fee; above it adds carFeeAdd per step. carFeeAll is added on top only
					// when there is no rail leg.
					if (System.Math.Abs(Temp_carlength) < 0.0000001 )
						Temp_carFee = 0;
					else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute.SLFDJZ.carFeeAll + MainSBDriveFeeCompute.SLFDJZ.carFeeBase;
						else
							Temp_carFee = MainSBDriveFeeCompute.SLFDJZ.carFeeBase;
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute.SLFDJZ.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute.SLFDJZ.carFeeAll + MainSBDriveFeeCompute.SLFDJZ.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute.SLFDJZ.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute.SLFDJZ.carFeeBase + Temp_carAddFee;
					}
				}
				else if (Temp_Mytype == SBClass.ZBYQup)
				{
                    if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
                    {
                        Temp_TrainFee = 0;
                        Temp_isZero = true;
                    }
                    else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001
                        || Temp_Trainlength < MainSBDriveFeeCompute.TranFeeBaseDis)
                        Temp_TrainFee = MainSBDriveFeeCompute.ZBYQup.TranFeeBase;
                    else
                    {
						Temp_TrainAddFee = MainSBDriveFeeCompute.ZBYQup.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute.ZBYQup.TranFeeBase + Temp_TrainAddFee;
					}

                    if (System.Math.Abs(Temp_carlength) < 0.0000001)
                        Temp_carFee = 0;
                    else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute.ZBYQup.carFeeAll + MainSBDriveFeeCompute.ZBYQup.carFeeBase;
						else
							Temp_carFee = MainSBDriveFeeCompute.ZBYQup.carFeeBase;
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute.ZBYQup.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute.ZBYQup.carFeeAll + MainSBDriveFeeCompute.ZBYQup.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute.ZBYQup.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute.ZBYQup.carFeeBase + Temp_carAddFee;
					}
				}
				else if (Temp_Mytype == SBClass.ZBYQdown)
				{
                    if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
                    {
                        Temp_TrainFee = 0;
                        Temp_isZero = true;
                    }
                    else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001
                             || Temp_Trainlength < MainSBDriveFeeCompute.TranFeeBaseDis)
                        Temp_TrainFee = MainSBDriveFeeCompute.ZBYQdown.TranFeeBase;
                    else
                    {
						Temp_TrainAddFee = MainSBDriveFeeCompute.ZBYQdown.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute.ZBYQdown.TranFeeBase + Temp_TrainAddFee;
					}

					if (System.Math.Abs(Temp_carlength) < 0.0000001 )
						Temp_carFee = 0;
					else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute.ZBYQdown.carFeeAll + MainSBDriveFeeCompute.ZBYQdown.carFeeBase;
						else
							Temp_carFee = MainSBDriveFeeCompute.ZBYQdown.carFeeBase;
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute.ZBYQdown.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute.ZBYQdown.carFeeAll + MainSBDriveFeeCompute.ZBYQdown.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute.ZBYQdown.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute.ZBYQdown.carFeeBase + Temp_carAddFee;
					}
				}
				else if (Temp_Mytype == SBClass.ZFQJ)
				{
                    if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
                    {
                        Temp_TrainFee = 0;
                        Temp_isZero = true;
                    }
                    else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute.TranFeeBaseDis) < 0.0000001
                             || Temp_Trainlength < MainSBDriveFeeCompute.TranFeeBaseDis)
                        Temp_TrainFee = MainSBDriveFeeCompute.ZFQJ.TranFeeBase;
                    else 
                    {
						Temp_TrainAddFee = MainSBDriveFeeCompute.ZFQJ.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute.ZFQJ.TranFeeBase + Temp_TrainAddFee;
					}

                    if (System.Math.Abs(Temp_carlength) < 0.0000001)
                        Temp_carFee = 0;
                    else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute.carFeeBaseDis)
                        if (Temp_isZero)
                            Temp_carFee = MainSBDriveFeeCompute.ZFQJ.carFeeAll + MainSBDriveFeeCompute.ZFQJ.carFeeBase;
                        else
                        {
                            // As with the other equipment types, a road distance at or below the
                            // base takes the flat base rate.
                            Temp_carFee = MainSBDriveFeeCompute.ZFQJ.carFeeBase;
                        }
                    else if (Temp_isZero)
                    {
                        Temp_carAddFee = MainSBDriveFeeCompute.ZFQJ.carFeeAdd * Temp_CFBase;
                        Temp_carFee = MainSBDriveFeeCompute.ZFQJ.carFeeAll + MainSBDriveFeeCompute.ZFQJ.carFeeBase + Temp_carAddFee;
                    }
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute.ZFQJ.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute.ZFQJ.carFeeBase + Temp_carAddFee;
					}
				}
			}
			catch (Exception){}
            // Parse failures inside the try leave the fees at whatever was set before the failure,
            // which is 0 when the type cell is unreadable.
            Temp_Fee = Temp_carFee + Temp_TrainFee;
			return Temp_Fee;
		}


		/// <summary>
		/// 和清单规范冲突，请大家注意！！！
		/// 这里按水规院的规定计算综合费率，不计算辅助材料费用
		/// </summary>
		private double ComputeFeeNoOther2014(BaseGrid grid)
		{
			// Same calculation as ComputeFeeNoOther, but every base distance, step and fee comes
			// from MainSBDriveFeeCompute2014. AfterEdit chooses this version only for projects
			// flagged is2014 with RationSortID 500.
			double Temp_Fee			= 0;
            double Temp_Trainlength	= 0;
            double Temp_carlength   = 0;
            double Temp_TrainFee	= 0;
            double Temp_carFee      = 0;
			double Temp_TrainAddFee	= 0;
			double Temp_carAddFee	= 0;
			bool Temp_isZero		= false;
			try
			{
				// An unparsable road distance counts as 0.
				Temp_carlength = Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBCarlength].ToString());	
			}
			catch (Exception)
			{
				Temp_carlength = 0;
			}
			try
			{
				// An unparsable rail distance counts as 0, meaning no rail leg.
				Temp_Trainlength = Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBTrainlength].ToString());	
			}
			catch (Exception)
			{
				Temp_Trainlength = 0;
			}
			try
			{
				// An unparsable type leaves both fees at 0.
				int Temp_Mytype	= int.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBtype].ToString());

				// Ceiling of the extra rail steps, using the 2014 base distance and step.
				double Temp_TFeex = (Temp_Trainlength - MainSBDriveFeeCompute2014.TranFeeBaseDis)/ MainSBDriveFeeCompute2014.TranFeeAddBaseDis;
				double b  = System.Math.Round(Temp_TFeex);
				if (Temp_TFeex > b) b++;
				// Ceiling of the extra road steps, using the 2014 road base and step.
				double Temp_CFeex = (Temp_carlength - MainSBDriveFeeCompute2014.carFeeBaseDis)/MainSBDriveFeeCompute2014.carFeeAddDis;
				double Temp_CFBase = System.Math.Round(Temp_CFeex);
				if (Temp_CFeex > Temp_CFBase) Temp_CFBase++;


				// The branches mirror the older method exactly: the rail fee is computed first,
				// and the road fee gets carFeeAll only when the rail distance is zero.
				if (Temp_Mytype == SBClass.SLFDJZ)
				{
					if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
					{
						Temp_TrainFee = 0;
						Temp_isZero = true;
					}
					else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute2014.TranFeeBaseDis) < 0.0000001
						|| Temp_Trainlength < MainSBDriveFeeCompute2014.TranFeeBaseDis)
						Temp_TrainFee = MainSBDriveFeeCompute2014.SLFDJZ.TranFeeBase;
					else
					{
						Temp_TrainAddFee = MainSBDriveFeeCompute2014.SLFDJZ.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute2014.SLFDJZ.TranFeeBase + Temp_TrainAddFee;
					}

					if (System.Math.Abs(Temp_carlength) < 0.0000001 )
						Temp_carFee = 0;
					else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute2014.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute2014.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute2014.SLFDJZ.carFeeAll + MainSBDriveFeeCompute2014.SLFDJZ.carFeeBase;
						else
							Temp_carFee = MainSBDriveFeeCompute2014.SLFDJZ.carFeeBase;
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.SLFDJZ.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute2014.SLFDJZ.carFeeAll + MainSBDriveFeeCompute2014.SLFDJZ.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.SLFDJZ.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute2014.SLFDJZ.carFeeBase + Temp_carAddFee;
					}
				}
				else if (Temp_Mytype == SBClass.ZBYQup)
				{
					if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
					{
						Temp_TrainFee = 0;
						Temp_isZero = true;
					}
					else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute2014.TranFeeBaseDis) < 0.0000001
						|| Temp_Trainlength < MainSBDriveFeeCompute2014.TranFeeBaseDis)
						Temp_TrainFee = MainSBDriveFeeCompute2014.ZBYQup.TranFeeBase;
					else
					{
						Temp_TrainAddFee = MainSBDriveFeeCompute2014.ZBYQup.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute2014.ZBYQup.TranFeeBase + Temp_TrainAddFee;
					}

					if (System.Math.Abs(Temp_carlength) < 0.0000001)
						Temp_carFee = 0;
					else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute2014.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute2014.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute2014.ZBYQup.carFeeAll + MainSBDriveFeeCompute2014.ZBYQup.carFeeBase;
						else
							Temp_carFee = MainSBDriveFeeCompute2014.ZBYQup.carFeeBase;
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.ZBYQup.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute2014.ZBYQup.carFeeAll + MainSBDriveFeeCompute2014.ZBYQup.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.ZBYQup.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute2014.ZBYQup.carFeeBase + Temp_carAddFee;
					}
				}
				else if (Temp_Mytype == SBClass.ZBYQdown)
				{
					if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
					{
						Temp_TrainFee = 0;
						Temp_isZero = true;
					}
					else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute2014.TranFeeBaseDis) < 0.0000001
						|| Temp_Trainlength < MainSBDriveFeeCompute2014.TranFeeBaseDis)
						Temp_TrainFee = MainSBDriveFeeCompute2014.ZBYQdown.TranFeeBase;
					else
					{
						Temp_TrainAddFee = MainSBDriveFeeCompute2014.ZBYQdown.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute2014.ZBYQdown.TranFeeBase + Temp_TrainAddFee;
					}

					if (System.Math.Abs(Temp_carlength) < 0.0000001 )
						Temp_carFee = 0;
					else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute2014.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute2014.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute2014.ZBYQdown.carFeeAll + MainSBDriveFeeCompute2014.ZBYQdown.carFeeBase;
						else
							Temp_carFee = MainSBDriveFeeCompute2014.ZBYQdown.carFeeBase;
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.ZBYQdown.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute2014.ZBYQdown.carFeeAll + MainSBDriveFeeCompute2014.ZBYQdown.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.ZBYQdown.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute2014.ZBYQdown.carFeeBase + Temp_carAddFee;
					}
				}
				else if (Temp_Mytype == SBClass.ZFQJ)
				{
					if (System.Math.Abs(Temp_Trainlength) < 0.0000001)
					{
						Temp_TrainFee = 0;
						Temp_isZero = true;
					}
					else if (System.Math.Abs(Temp_Trainlength - MainSBDriveFeeCompute2014.TranFeeBaseDis) < 0.0000001
						|| Temp_Trainlength < MainSBDriveFeeCompute2014.TranFeeBaseDis)
						Temp_TrainFee = MainSBDriveFeeCompute2014.ZFQJ.TranFeeBase;
					else
					{
						Temp_TrainAddFee = MainSBDriveFeeCompute2014.ZFQJ.TranFeeAddBase*b;
						Temp_TrainFee = MainSBDriveFeeCompute2014.ZFQJ.TranFeeBase + Temp_TrainAddFee;
					}

					if (System.Math.Abs(Temp_carlength) < 0.0000001)
						Temp_carFee = 0;
					else if (System.Math.Abs(Temp_carlength - MainSBDriveFeeCompute2014.carFeeBaseDis) < 0.0000001 || Temp_carlength < MainSBDriveFeeCompute2014.carFeeBaseDis)
						if (Temp_isZero)
							Temp_carFee = MainSBDriveFeeCompute2014.ZFQJ.carFeeAll + MainSBDriveFeeCompute2014.ZFQJ.carFeeBase;
						else
						{
							// Same flat base rate as the older table's ZFQJ
							// short-distance branch.
							Temp_carFee = MainSBDriveFeeCompute2014.ZFQJ.carFeeBase;
						}
					else if (Temp_isZero)
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.ZFQJ.carFeeAdd * Temp_CFBase;
						Temp_carFee = MainSBDriveFeeCompute2014.ZFQJ.carFeeAll + MainSBDriveFeeCompute2014.ZFQJ.carFeeBase + Temp_carAddFee;
					}
					else
					{
						Temp_carAddFee = MainSBDriveFeeCompute2014.ZFQJ.carFeeAdd * Temp_CFBase ;
						Temp_carFee = MainSBDriveFeeCompute2014.ZFQJ.carFeeBase + Temp_carAddFee;
					}
				}
			}
			catch (Exception){}
			// The result is the combined rail and road rate that AfterEdit writes into the rate
			// column.
			Temp_Fee = Temp_carFee + Temp_TrainFee;
			return Temp_Fee;
		}


        /// <summary>
		/// 计算运杂费
		/// </summary>
		private double ComputeFee(BaseGrid grid)
		{
			//运杂费   =(单位重量运杂费+（1+单位重量运杂费/100）*单位重量采购及保管费
			//         +单位重量运输保险费+单位重量大件运输增加费)*折减系数

            double Fee				= 0;
            // All inputs are read from the grid's current row, and the rate comes from the column
            // AfterEdit has just filled in.
            double TrainFee			= 0;
            double driveBXFee		= 0;
            double buyBGFee			= 0;
            double bigAdd			= 0;
            double numforFee		= 0;
			try
			{
				// All five parses share one try. If one fails, it and the values after it stay 0.
				// Because the reduction factor is parsed last, any failure makes the result 0.
				TrainFee		= System.Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.coldSBCarAndTrain].ToString());	
				buyBGFee		= System.Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBuyBGFee].ToString());	
				driveBXFee		= System.Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBDriveBXFee].ToString());	
				bigAdd		    = System.Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBBigAddFee].ToString());	
				numforFee		= System.Double.Parse(grid[grid.Row, grid.Cols.Fixed + PrjSBDriveFeeCols.colSBnumforFee].ToString());	
			}
			catch (Exception){}
			// The purchase and storage rate is applied to 1 plus the transport rate as a
			// percentage. With a rate of 4 and purchase 0.5, that term is 1.04 × 0.5 = 0.52. The
			// whole sum is then scaled by the reduction factor.
			Fee	= (TrainFee + (1+ TrainFee/100)*buyBGFee 
						+ driveBXFee + bigAdd)*numforFee;
			return Fee;
		}
		#endregion

        #region 接口函数
        /// <summary>
		/// 导入数据
		/// </summary>
		public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
		{
			// Each row of the first table is inserted through the insert command. The data set
			// must contain at least one table.
			foreach (DataRow row in dt.Tables[0].Rows)
			{
				SqlCommand cmd	= Get_InsertCommand(row);
				object refvalue = null;
				// ImportOption is passed by reference, so any change ImportRecord makes to it
				// carries over to the following rows.
				ImportExportFunction.ImportRecord(cmd, null, null, ref ImportOption, ref refvalue);
			}
			// The result is true whatever happened to the individual rows.
			return true;
		}

		/// <summary>
		/// 导出数据
		/// </summary>
		public override  DataSet ExportFile(string exportDb)
		{
			// Reads the connection's current database name.
			string db = TheModule.Connection.Database;		//拷贝前数据库

			try
			{
				// The placeholder takes a bracketed database name, so the procedure runs in that
				// database rather than the connection's default.
				string cmdText = "exec {0}.[DBO].[GS_GetSBDriveFee_select]";
				string toDb = "";
				// A null or blank export target falls back to the current connection's database.
				if (exportDb != null && exportDb.Trim().Length > 0)
					toDb = exportDb;
				else
					toDb = TheModule.Connection.Database;	//拷贝后后数据库

				// Strips surrounding spaces and outer brackets, doubles any inner ']' and wraps
				// the result in brackets so the name stays one identifier. For example, "[Proj]"
				// becomes "[Proj]" and "Proj]X" becomes "[Proj]]X]".
				toDb = "[" + toDb.Trim().TrimStart('[').TrimEnd(']').Replace("]", "]]") + "]";
				
				cmdText = string.Format(cmdText, toDb);

                // The command is sent as plain text and the data set it produces is returned
                // directly.
                DataSet dr = TheModule.ExecuteDataset(CommandType.Text, cmdText);
                return dr;
			}
			finally
			{

			}

		}
        #endregion
    }
}
