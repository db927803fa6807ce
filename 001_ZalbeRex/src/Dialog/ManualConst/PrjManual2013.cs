/*
 * Supplies grid adapters for several manual coefficient tables: area, appended calculation
 * coefficients, auxiliary wage and base wage. Each adapter is a PrjDataAccess subclass that gives
 * a frozen-column count, a pipe-separated caption, stored-procedure select and update commands,
 * and grid display hooks. Each matching Cols class holds column offsets that are added to the
 * grid's fixed-column count to reach a data column. Select commands carry no parameters, while
 * update commands take parameters that ParameterDefine builds from the edited row. Several
 * captions and behaviours switch on the ration sort ID values 85000, 86001 and 90017.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;

using UI;
using C1.Win.C1FlexGrid;

using ZalbeRex.CodeDefine;
using ZalbeRex.Static;
namespace ZalbeRex.Dialog.ManualConst
{
    /// <summary>
    /// Column offsets for PrjManual2013sd, counted from the first non-fixed grid column and
    /// matching the three caption headings in order.
    /// </summary>
    public class PrjManual2013Cols
    {
        public static readonly int ID = 0;
        public static readonly int AreaName = 1;
        public static readonly int AreaQuotiety = 2;
    }

    /// <summary>
    /// Runs the same select and update procedures, and uses the same parameter builder, as
    /// PrjManualArea; only the caption text differs.
    /// </summary>
    public class PrjManual2013sd : PrjDataAccess
    {
        
        public override int DataColFrozen
        {
            get { return 1; }
        }

        /// <summary>
        /// Headings are separated by '|', one per offset in PrjManual2013Cols, so adding a column
        /// means changing both places together.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                string sCaption = "ID|地区类别|比例";
                return sCaption;
            }
        }

        /// <summary>
        /// The row argument is ignored and no parameters are added, so the procedure returns its
        /// whole result set over the connection held in m_Connection.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = this.m_Connection;
            mSelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mSelectCommand.CommandText = "Gs_Manual_Area_select";

            return mSelectCommand;
        }
        /// <summary>
        /// The name is schema-qualified; Trim has no effect on this literal. Each parameter built
        /// from the row is copied one at a time into the command's collection.
        /// </summary>
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = this.m_Connection;
            mUpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "[DBO].[Gs_Manual_Area_Update]".Trim();

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUAL_Area(row);
            for (int i = 0; i < parameters.Length; i++)
                mUpdateCommand.Parameters.Add(parameters[i]);

            return mUpdateCommand;
        }

        /// <summary>
        /// Adds nothing beyond the base setup, so these columns keep default formatting.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
        }

    }

    //增加计算系数
    public class PrjManualAppendCols
    {
        /// <summary>
        /// Offsets for the appended-coefficient grid; GzAndAdvance and Cj hold the two rate columns
        /// that are formatted and drawn as percentages below.
        /// </summary>
        public static readonly int ID = 0;
        public static readonly int Item = 1;
        public static readonly int GzAndAdvance = 2;
        public static readonly int Cj = 3;
     
    }

    public class PrjManualAppend : PrjDataAccess
    {

        public override int DataColFrozen
        {
            get { return 1; }
        }

        /// <summary>
        /// Reads the sort ID from TheModule.m_PrjProperty, unlike the auxiliary and base adapters,
        /// which read TheGlobalRationSort. The checks are separate ifs on distinct values, so at
        /// most one replacement applies: 85000 or 86001 relabels the last two columns as skilled
        /// and general workers, and 90017 gives the surcharge-rate caption.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                string sCaption = "ID|项目|工长及高中级工|初级工";
                if (TheModule.m_PrjProperty.RationSortID == 85000
       || TheModule.m_PrjProperty.RationSortID == 86001)
                    sCaption = "ID|项目|技工|普工";
                if(TheModule.m_PrjProperty.RationSortID==90017)
                    sCaption = "ID|项目|工资附加费费率标准|fee";
                return sCaption;
            }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = this.m_Connection;
            mSelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mSelectCommand.CommandText = "Gs_Manual_Append_select";


            return mSelectCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = this.m_Connection;
            mUpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "[DBO].[Gs_Manual_Append_Update]".Trim();

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUAL_Append(row);
            for (int i = 0; i < parameters.Length; i++)
                mUpdateCommand.Parameters.Add(parameters[i]);

            return mUpdateCommand;
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            // Three decimals are kept for the two rate columns, although OnDrawOwnerCell replaces
            // their displayed text with a percentage.
            base.OnBeforeShowGrid(grid);
            
           ((RowCol) grid.Cols[grid.ColFixed + PrjManualAppendCols.GzAndAdvance]).Format = "0.000";
           ((RowCol) grid.Cols[grid.ColFixed + PrjManualAppendCols.Cj]).Format = "0.000";

        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
            // Header rows keep their caption text and are never converted.
            if (e.Row < grid.Rows.Fixed)
                return;
            // Only the two rate columns are rewritten; other columns draw unchanged.
            if (e.Col == grid.ColFixed + PrjManualAppendCols.GzAndAdvance
                || e.Col == grid.ColFixed + PrjManualAppendCols.Cj)
            {
                object cell = grid[e.Row, e.Col];
                // Empty or whitespace-only cells are left blank instead of being parsed.
                if (cell == null || cell.ToString().Trim() == "")
                    return;
                // The stored value is a fraction scaled to a percent, so 0.125 is shown as
                // "12.5%". Text that double.Parse cannot read throws FormatException here.
                double result = double.Parse(cell.ToString());
                string str_result = (result * 100) + "%";
                e.Text = str_result;
            }
        }
   }

    #region 地区系数
    /// <summary>
    /// Offsets for the area grid: ID, area name and area coefficient.
    /// </summary>
    public class PrjManualAreaCols
    {
        public static readonly int ID = 0;
        public static readonly int AreaName = 1;
        public static readonly int AreaQuotiety = 2;
    }

    /// <summary>
    /// Handles area coefficients through the Gs_Manual_Area procedures and the
    /// get_UPDATE_MANUAL_Area parameter builder.
    /// </summary>
    public class PrjManualArea : PrjDataAccess
    {

        public override int DataColFrozen
        {
            get { return 1; }
        }

        public override string GridCaption
        {
            get
            {
                string sCaption = "ID|地区名称|地区系数";
                return sCaption;
            }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = this.m_Connection;
            mSelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mSelectCommand.CommandText = "Gs_Manual_Area_select";


            return mSelectCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = this.m_Connection;
            mUpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "[DBO].[Gs_Manual_Area_Update]".Trim();

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUAL_Area(row);
            for (int i = 0; i < parameters.Length; i++)
                mUpdateCommand.Parameters.Add(parameters[i]);

            return mUpdateCommand;
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
        }

    }
    #endregion

    #region 辅助工资 
    /// <summary>
    /// Offsets for the auxiliary wage grid. Hinge receives the value picked in the dialog opened by
    /// OnCellButtonClick.
    /// </summary>
    public class PrjManualAuxiliaryCols
    {
        public static readonly int ID = 0;
        public static readonly int Item = 1;
        public static readonly int Hinge = 2;
        public static readonly int WaterAndRiver = 3;
    }

    public class PrjManualAuxiliary : PrjDataAccess
    {

        public override int DataColFrozen
        {
            get { return 1; }
        }

        /// <summary>
        /// Sort 85000 gives its own heading for the third column. Sorts 86001 and 90017 share one
        /// heading, and any other ID keeps the default two-column project split.
        /// </summary>
        public override string GridCaption
        {
            get
            {
                string sCaption = "ID|项目名称|枢纽工程|引水工程及河道工程";
                if (TheGlobalRationSort.ID == 85000)
                    sCaption = "ID|项目名称|辅助工资、福利、劳保|auxi";
                else if (TheGlobalRationSort.ID == 86001)
                    sCaption = "ID|项目名称|辅助工资标准|auxi";
                else if (TheGlobalRationSort.ID == 90017)
                    sCaption = "ID|项目名称|辅助工资标准|auxi";
                return sCaption;
            }
        }

        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = this.m_Connection;
            mSelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mSelectCommand.CommandText = "GS_Manual_Auxiliary_Select";

            return mSelectCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = this.m_Connection;
            mUpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "[DBO].[Gs_Manual_Auxiliary_Update]".Trim();

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUAL_Auxiliary(row);
            for (int i = 0; i < parameters.Length; i++)
                mUpdateCommand.Parameters.Add(parameters[i]);

            return mUpdateCommand;
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
            
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualAuxiliaryCols.Hinge]).Format = "0.00";
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualAuxiliaryCols.WaterAndRiver]).Format = "0.00";
            
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
            // Only under sort 86001, Item cells labelled with either of the two allowance names
            // get the RedDownTh image, marking the rows whose button opens a dialog. A null cell
            // in that column would throw on ToString.
            if (TheGlobalRationSort.ID == 86001)
                if (e.Col == grid.Cols.Fixed + PrjManualAuxiliaryCols.Item)
                    if (grid[e.Row, e.Col].ToString() == "地区补贴" || grid[e.Row,e.Col].ToString()=="地区津贴标准")
                        e.Image = UIResource.ImageList.Images[UIResourceIndex.RedDownTh];

        }

        /// <summary>
        /// ComboList "..." makes C1FlexGrid show an ellipsis button that raises the cell-button
        /// event. It is set on the whole Item column on every edit, so every row gets the button,
        /// but only the two labelled rows react to it.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
        {
            base.OnBeforeEdit(grid, e);
            if (TheGlobalRationSort.ID == 86001)
                ((RowCol)grid.Cols[grid.Cols.Fixed + PrjManualAuxiliaryCols.Item]).ComboList = "...";
        }

        public override void OnCellButtonClick(BaseGrid grid, RowColEventArgs e)
        {
            base.OnCellButtonClick(grid, e);
            // Label "地区补贴" opens Manul_DQBT in mode 0. ShowDialog blocks until the dialog closes,
            // and then its d value is read.
            if (grid[e.Row, grid.Cols.Fixed + PrjManualAuxiliaryCols.Item].ToString() == "地区补贴")
            {
                Manul_DQBT m_c = new Manul_DQBT(TheItemForm.m_PrjModule,0);
                m_c.ShowDialog();
                decimal _accord = m_c.d;
                // Only a positive result is written into the Hinge cell of the same row; zero or a
                // negative value leaves the cell as it was.
                if (_accord > 0)
                    grid[e.Row, grid.Cols.Fixed + PrjManualAuxiliaryCols.Hinge, true] = _accord;
            }
            // Label "地区津贴标准" opens the same dialog in mode 1. The labels differ, so at most one of
            // the two blocks runs per click.
            if (grid[e.Row, grid.Cols.Fixed + PrjManualAuxiliaryCols.Item].ToString() == "地区津贴标准")
            {
                Manul_DQBT m_c = new Manul_DQBT(TheItemForm.m_PrjModule,1);
                m_c.ShowDialog();
                decimal _accord = m_c.d;
                if (_accord > 0)
                    grid[e.Row, grid.Cols.Fixed + PrjManualAuxiliaryCols.Hinge, true] = _accord;
            }
        }
    }

    #endregion

    #region 基本工资
    
    /// <summary>
    /// Six offsets for the base wage grid; ID, GljCode and Name come before the unit and the two
    /// wage columns.
    /// </summary>
    public class PrjManualBaseCols
    {
        public static readonly int ID = 0;
        public static readonly int GljCode = 1;
        public static readonly int Name = 2;
        public static readonly int Unit = 3;
        public static readonly int Hinge = 4;
        public static readonly int WaterAndRiver = 5;
    }
    
    public class PrjManualBase : PrjDataAccess
    {

        /// <summary>
        /// Returns 3, one more than the other adapters, matching the extra code and name columns
        /// that come before the values.
        /// </summary>
        public override int DataColFrozen
        {
            get { return 3; }
        }

        public override string GridCaption
        {
            get
            {
                string sCaption = "ID|GljCode|名称|Unit|枢纽工程|引水及河道工程";
                // For the three listed sort IDs the Hinge column is relabelled as the base wage
                // standard, and the last heading becomes "Base".
                if (TheGlobalRationSort.ID == 85000
                    || TheGlobalRationSort.ID == 86001
                    || TheGlobalRationSort.ID == 90017)
                    sCaption = "ID|GljCode|名称|Unit|基本工资标准|Base";
                return sCaption;
            }
        }
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mSelectCommand = new SqlCommand();
            mSelectCommand.Connection = this.m_Connection;
            mSelectCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mSelectCommand.CommandText = "Gs_Manual_Base_select";

            return mSelectCommand;
        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mUpdateCommand = new SqlCommand();
            mUpdateCommand.Connection = this.m_Connection;
            mUpdateCommand.CommandType = System.Data.CommandType.StoredProcedure;
            mUpdateCommand.CommandText = "[DBO].[Gs_Manual_Base_Update]".Trim();

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUAL_Base(row);
            for (int i = 0; i < parameters.Length; i++)
                mUpdateCommand.Parameters.Add(parameters[i]);

            return mUpdateCommand;
        }

        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);

            ((RowCol)grid.Cols[grid.ColFixed + PrjManualBaseCols.Hinge]).Format = "0.00";
            ((RowCol)grid.Cols[grid.ColFixed + PrjManualBaseCols.WaterAndRiver]).Format = "0.00";

        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
        }
    }

    #endregion


    #region 其他补充定义 
    /// <summary>
    /// Offsets for a name and value pair table with an ID column.
    /// </summary>
    public class PrjManualOtherCols
    {
        public static readonly int ID = 0;
        public static readonly int Name = 1;
        public static readonly int Value = 2;
    }
    #endregion
}
