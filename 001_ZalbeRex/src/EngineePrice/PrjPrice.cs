/*
 * Drives a grid of project unit prices stored in the ProjPrice table, with one instance per price
 * category held by TheModule. The Get_*Command overrides hand the base data layer stored-procedure
 * commands for reading and saving rows. Grid hooks fill defaults on insert, guard edits and
 * deletes, and set up column maps before display. Copy and paste, import and export all rebuild
 * the same three-level tree in the database: a price, its linked rations, and each ration's detail
 * rows, with new ids passed down from parent to child. Row order is kept in the SmallOrder column,
 * which the move-up/down and sort commands rewrite.
 */
using System;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using System.Collections;
using System.Data.SqlClient;
using ZalbeRex.Function;
using ZalbeRex.Static;
using VbLibrary.DataLayer;
using C1.Win.C1Command;
namespace ZalbeRex.EngineePrice
{
	/// <summary>
	/// PrjPrice 的摘要说明。
	/// </summary>
	public class PrjPrice:PrjDataAccess
	{
		public PrjPrice()
		{
			// Pipe-separated captions for the grid columns, listed in the order the PrjPriceCols
			// offsets address them in grid rows and data rows.
			GridCaption = "Update|SmallOrder|PriceID|编号|名称|单位|单价|取费类别|ConstructPlan|ManualNum|MaterialNum|MachineNum|PriceSort|UserName";

            m_ColIdex = new ColIdexs();
            // Rows of this grid are identified by the PriceID column.
            m_ColIdex.ID = PrjPriceCols.PriceID;

		}
        public override int DataColFrozen
        {
            get
            {
                return 4;
            }
        }
        /// <summary>
        /// Must be assigned before a fee sort cell is edited, because AfterEdit calls it with no
        /// null check.
        /// </summary>
        public PrjRationDetail TheDetail = null;
        /// <summary>
        /// All four Get_*Command builders follow one pattern: a stored procedure on the shared
        /// m_Connection, with parameters built by ParameterDefine from the given row.
        /// </summary>
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand selectCommand = new SqlCommand();
            selectCommand.Connection = m_Connection;
            selectCommand.CommandType = CommandType.StoredProcedure;
            selectCommand.CommandText = "GS_ProjPrice_Select";

            SqlParameter[] sqlParameters = ParameterDefine.get_SELECT_Price(row);

            for (int i = 0; i < sqlParameters.Length; i++)
                selectCommand.Parameters.Add(sqlParameters[i]);
            return selectCommand;

        }
        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand updateCommand = new SqlCommand();
            updateCommand.Connection = m_Connection;
            updateCommand.CommandType = CommandType.StoredProcedure;
            updateCommand.CommandText = "GS_ProjPrice_Update";


            SqlParameter[] sqlParameters = ParameterDefine.get_UPDATE_Price(row);

            for (int i = 0; i < sqlParameters.Length; i++)
                updateCommand.Parameters.Add(sqlParameters[i]);
            return updateCommand;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand insertCommand = new SqlCommand();
            insertCommand.Connection = m_Connection;

            insertCommand.CommandType = CommandType.StoredProcedure;
            insertCommand.CommandText = "GS_ProjPrice_Insert";

            SqlParameter[] sqlParameters = ParameterDefine.get_INSERT_Price(row);

            for (int i = 0; i < sqlParameters.Length; i++)
                insertCommand.Parameters.Add(sqlParameters[i]);
            return insertCommand;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand deleteCommand = new SqlCommand();
            deleteCommand.Connection = m_Connection;
            deleteCommand.CommandType = CommandType.StoredProcedure;
            deleteCommand.CommandText = "GS_ProjPrice_Delete";

            SqlParameter[] sqlParameters = ParameterDefine.get_DELETE_Price(row);

            for (int i = 0; i < sqlParameters.Length; i++)

                deleteCommand.Parameters.Add(sqlParameters[i]);
            return deleteCommand;
        }

        /// <summary>
        /// Builds the next free code for a prefix by reading the four digits that follow it. For
        /// prefix "C", LEFT(PriceCode, 5) of "C0012" gives "C0012", and RIGHT of that gives "0012".
        /// If the maximum is 12, the result is "C0013". Codes that contain a dot (pasted copies)
        /// are left out of the scan.
        /// </summary>
        private string getPriceCode(string prx)
        {
            string cmdText = "SELECT MAX(RIGHT(LEFT(PriceCode, {0}), 4)) AS num FROM ProjPrice WHERE (RIGHT(LEFT(PriceCode, {0}), 4) BETWEEN '0000' AND '9999') AND   PriceCode NOT LIKE '%.%'";
            // The width is the prefix length plus four digits, so "SSL" reads 7 characters and "C"
            // reads 5.
            cmdText = string.Format(cmdText, 4 + prx.Length);

            object result = TheModule.ExecuteScalar(CommandType.Text, cmdText);
            int num = 0;
            try
            {
                // When the query yields nothing, ToString or Parse throws, the handler runs and
                // num stays 0, so the first code for "C" is "C0001". After 9999 the format gives a
                // five-digit number such as "C10000".
                num = int.Parse(result.ToString());
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }
            
            return prx+(num + 1).ToString("0###");
        }

        /// <summary>
        /// Sets the defaults for a row added from the UI on both the grid row and the backing
        /// DataRow. UserData holds the category number that selects the code prefix. If it matches
        /// none of the four categories, code stays null.
        /// </summary>
        public override void OnBeforeInsertFromUI(DataRow dRow,Row _gridRow,int colFixed,Row parentGridRow,int parentColFixed,object UserData)
        {
            base.OnBeforeInsertFromUI(dRow, _gridRow, colFixed, parentGridRow, parentColFixed,UserData);
            int sort = int.Parse(UserData.ToString());
            string code = null;
            if (PriceType.IntConstruct == sort) 
                code = getPriceCode("C");
            if (PriceType.IntInsatll  == sort) 
                code = getPriceCode("I");
            if (PriceType.IntSemi == sort)
                code = getPriceCode("R");
            if (PriceType.IntSsl == sort)
                code = getPriceCode("SSL");
            if (_gridRow != null)
            {
                _gridRow[colFixed+PrjPriceCols.allowEdit] = true;
                _gridRow[colFixed+PrjPriceCols.Price] = 0;
                _gridRow[colFixed+PrjPriceCols.FeeSortID] = -1;
                _gridRow[colFixed+PrjPriceCols.PriceSort]= sort;
                _gridRow[colFixed + PrjPriceCols.PriceCode] = code;
                // A new row is placed after all existing rows: with 5 grid rows it gets SmallOrder
                // 6.
                _gridRow[colFixed + PrjPriceCols.SmallOrder] = TheGrid.Rows.Count + 1;
                // When at least one data row exists, the new row takes the fee sort of the last
                // row, which replaces the -1 set just above.
                if (TheGrid.Rows.Count > TheGrid.Rows.Fixed)
                {                    
                    object fsid=TheGrid.Rows[TheGrid.Rows.Count-1][TheGrid.ColFixed+PrjPriceCols.FeeSortID];
                    _gridRow[TheGrid.ColFixed+PrjPriceCols.FeeSortID] = fsid;
                }
            }
                        
            if (dRow != null)
            {
                dRow[PrjPriceCols.allowEdit] = 1;
                dRow[PrjPriceCols.Price] = 0;
                dRow[PrjPriceCols.FeeSortID] = -1;
                dRow[PrjPriceCols.PriceSort] = sort;
                dRow[PrjPriceCols.PriceCode] = code;
                dRow[PrjPriceCols.SmallOrder] = TheGrid.Rows.Count + 1;
                if (TheGrid.Rows.Count > TheGrid.Rows.Fixed)
                {                    
                    object fsid=TheGrid.Rows[TheGrid.Rows.Count-1][TheGrid.ColFixed+PrjPriceCols.FeeSortID];
                    dRow[PrjPriceCols.FeeSortID] = fsid;
                }
            }

        }
        /// <summary>
        /// Runs before the grid is shown. It binds the fee sort column to the names fetched for
        /// this module and the category column to PriceType.DicMap, so both show text while storing
        /// ids. Any failure is passed to the shared handler, and the cursor is still reset
        /// afterwards.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                FetchFeeSort feeSort = new ZalbeRex.Static.FetchFeeSort(grid.PrjDataAccess.TheModule);
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.FeeSortID].DataMap = feeSort.dic;
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.FeeSortID].TextAlign = TextAlignEnum.LeftCenter;
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.PriceSort].DataMap = PriceType.DicMap;
                grid.Cols[grid.Cols.Fixed + PrjPriceCols.PriceSort].TextAlign = TextAlignEnum.LeftCenter;
                // Only the category that equals PriceType.IntSemi gets a fixed list of choices for
                // the name column.
                int sort=int.Parse(grid.UserData.ToString());
                if(PriceType.IntSemi==sort)
                    grid.Cols[grid.Cols.Fixed+PrjPriceCols.Name].ComboList=
                        "|||混凝土拌制|混凝土运输km|砂浆拌制|砂浆运输km|土方运输|石渣运输km";
                grid.Cols[grid.ColFixed+PrjPriceCols.Price].Format="0.00";
            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex, null);
            }            
            Cursor.Current = Cursors.Default;
        }
        /// <summary>
        /// Checks every edit against the owner of the price. When the owner differs from the
        /// current user, the message panel held in UserData2 shows that owner's name, but the edit
        /// still goes ahead. The price code column is never editable, because codes come from
        /// getPriceCode and PasteFrom.
        /// </summary>
        public override void OnBeforeEdit(BaseGrid grid,RowColEventArgs e)
        {
            try
            {
                Cursor.Current=Cursors.WaitCursor;
                string prcUser="";
                if (!isSelfPrice(grid[e.Row,grid.Cols.Fixed+PrjPriceCols.PriceID],ref prcUser))
                {
                    ((Message)grid.UserData2).Visable = true;
                    ((Message)grid.UserData2).err = 2;
                    string strTemp="当前单价为用户【{0}】所建！";
                    ((Message)grid.UserData2).strMessage = string.Format(strTemp, prcUser);
                }
                else
                    ((Message)grid.UserData2).Visable=false;
                if (e.Col ==grid.ColFixed+PrjPriceCols.PriceCode)
                    e.Cancel = true;

            }
            catch (Exception)
            {
                // Any failure, such as a missing owner row that makes ToString throw in
                // isSelfPrice, cancels the edit.
                e.Cancel = true;
            }
            finally
            {
                Cursor.Current=Cursors.Default;
            }
        }
        /// <summary>
        /// Returns whether the trimmed UserName stored for the price equals the current UserName.
        /// The owner's name is returned through the ref argument so the caller can show it.
        /// </summary>
        private bool isSelfPrice(object priceid,ref string PriceUsername)
        {
            string sql = "SELECT top 1 LTRIM(RTRIM(UserName)) AS UserName FROM ProjPrice WHERE (PriceID = {0})";
            sql = string.Format(sql, priceid);
            PriceUsername=TheModule.ExecuteScalar(CommandType.Text, sql).ToString().Trim();
            bool result=PriceUsername.Equals(UserName);
            return result;
        }
        /// <summary>
        /// A price whose id appears in GetUsedPrice cannot be deleted. The user is warned and
        /// canDelete is cleared; otherwise the caller's value is left as it is.
        /// </summary>
        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
        {
            int colUserName = grid.Cols.Fixed + PrjPriceCols.allowEdit;
            // A non-numeric id becomes -1, which isUsed will not match because GetUsedPrice
            // excludes -1.
            int id = CommonCSharp.Function.ToInt(TheGrid[row, TheGrid.ColFixed + PrjPriceCols.PriceID],-1,false);
            if (isUsed(id))
            {
                MessageBox.Show("单价被引用不允许删除","警告", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
                    canDelete = false;
            }
        }

        
        public override void AfterEdit(BaseGrid grid,RowColEventArgs e)
        {
            base.AfterEdit(grid,e);
            // Changing the fee sort recalculates the engineering price of the current row through
            // the detail object.
            if (e.Col == grid.ColFixed + PrjPriceCols.FeeSortID)
                TheDetail.CalcluteEngineePrice(TheGrid.Row);
        }        
        /// <summary>
        /// Opens the price analysis dialog for the current row. A negative fee sort, which is the
        /// value new rows start with, moves the cursor to that column, shows a tip and stops. The
        /// fee checks for the other categories only show warnings, and the dialog opens anyway.
        /// </summary>
        public void AnalyseCommand_Click(object sender, ClickEventArgs e)
        {
            //判断取费
            object FeeSortID = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.FeeSortID];
            // The direct cast needs the cell to hold a boxed int.
            if ((int)FeeSortID < 0)
            {
                TheGrid.Col = TheGrid.ColFixed + PrjPriceCols.FeeSortID;
                BaseForm.ShowGridTip(TheGrid, "当前单价还没有设置取费！", EnumStatusMode.Warring);
                return;
            }
            object PriceSort = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.PriceSort];
            object PriceID = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.PriceID];
            //当前单价不是中间单价或SSL单价时检查
            if (CommonCSharp.Function.ToInt(PriceSort, 0, false) != 8 && CommonCSharp.Function.ToInt(PriceSort, 0, false) != 4)
            {
                //同时当前单价存在中间单价的引用，判断取费中是否对应中间单价进行了设置
                if (GetSemiPriceFeeWrong(PriceID, FeeSortID))
                {                    
                    MessageBox.Show("当前单价引用了中间单价，但取费中尚未设置，\n请在取费管理中设置中间单价项目！","警告",MessageBoxButtons.OK,MessageBoxIcon.Warning);                    
                }
                //项目设置了要求在单价中显示估算扩大，则判断取费中是否对应估算扩大进行了设置
                if (TheModule.m_PrjProperty.isShowGysNum)  
                {            
                    if (GetGuSAddWrong(FeeSortID))
                    {                        
                        MessageBox.Show("项目设置了在单价中显示估算扩大，但当前单价取费中尚未设置估算扩大内容，\n请在取费管理中设置估算扩大项目！", "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning);                        
                    }
                }
                
            }

            // The dialog receives this instance so it can work on this price grid.
            Dialog.DlgPriceAnalyse dlg = new ZalbeRex.Dialog.DlgPriceAnalyse();
            dlg.PriceID=PriceID;
            dlg.TheModule=TheModule;
            dlg.ThePrice=this;
            dlg.FeeSortID = FeeSortID;
            dlg.ShowDialog();	
        }
        
        /// <summary>
        /// Copies the selected grid rows into a new DataSet whose table has the schema of
        /// TheDataTable. If the selection yields no rows, copyToData keeps whatever the base call
        /// put there.
        /// </summary>
        public override void CopyTo(ref object copyToData)
        {
            //单价编号不被复制					
            base.CopyTo(ref copyToData);            
            DataSet copyData=new DataSet();            
            DataTable data=TheDataTable.Clone();
            ArrayList Ids=new ArrayList();
            for(int i= TheGrid.Selection.TopRow;i<=TheGrid.Selection.BottomRow;i++)
            {
                DataRowView row=(DataRowView)TheGrid.Rows[i].DataSource;
                data.ImportRow(row.Row);
            }          
            if (data.Rows.Count <= 0)
                return;
            copyData.Tables.Add(data);
            copyToData=copyData;
        }
        /// <summary>
        /// Pastes each copied price as a new record, together with its rations, their details and
        /// its own detail rows. A failure on one price goes to the handler, and the loop moves on
        /// to the next price.
        /// </summary>
        public override void PasteFrom(DataSet dt)
        {
            base.PasteFrom (dt);
            //记录编码第一条
            
            foreach(DataRow dr in dt.Tables[0].Rows)
            {
                object oldID=dr[PrjPriceCols.PriceID];
                string priceCode=dr[PrjPriceCols.PriceCode].ToString().Trim();
                string newPriceCode="";
                
                // Copies get a dotted two-digit suffix. "C0012" looks for the highest "C0012.nn"
                // and yields "C0012.04" when "03" is the highest. Copying "C0012.03" removes the
                // last two characters first, so it draws from the same "C0012." series.
                if(priceCode.IndexOf(".",0)>0)
                {
                    string strSql="select max(right(replace(PriceCode,' ',''),2)) from dbo.ProjPrice where pricecode like '"+priceCode.Remove(priceCode.Length-2,2).Replace("'", "''")+"%'";
                    object objResult = TheModule.ExecuteScalar(CommandType.Text, strSql);
                    // If ToInt returns its -1 fallback when no copy exists yet, the increment
                    // makes the first suffix 00.
                    int nPriceCode = CommonCSharp.Function.ToInt(objResult, -1, false);
                    nPriceCode ++;
                    newPriceCode =  priceCode.Remove(priceCode.Length-2,2)+nPriceCode.ToString("0#");

                }
                else
                {
                    string strSql="select max(right(replace(pricecode,' ',''),2)) from dbo.ProjPrice where pricecode like '"+priceCode.Replace("'", "''")+".%'";
                    object objResult = TheModule.ExecuteScalar(CommandType.Text, strSql);
                    int nPriceCode = CommonCSharp.Function.ToInt(objResult, -1, false);
                    nPriceCode ++;
                    newPriceCode =  priceCode+"."+nPriceCode.ToString("0#");

                }
                dr[PrjPriceCols.PriceCode]= newPriceCode;
                
                SqlParameter[] insertParam = ParameterDefine.get_INSERT_Price(dr);
                try
                {   
                    object RationID=null;
                    // The insert procedure returns the new id through its @PriceID parameter,
                    // which the loop below reads back. The variable RationID here holds the new
                    // price id.
                    TheModule.ExecuteDataset(CommandType.StoredProcedure,"GS_ProjPrice_Insert",insertParam);             
                    for (int i = 0; i < insertParam.Length; i++)
                    {
                        string  parammeterName=insertParam[i].ParameterName;
                        if (parammeterName.Trim().Equals("@PriceID"))
                            RationID = insertParam[i].Value;
                    }
                    // insert PriceRation
                    SqlParameter[] selParam = {
                                            new SqlParameter("@PriceID", SqlDbType.Int, 9, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, oldID),
                                            new SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, true, ((System.Byte)(0)), ((System.Byte)(0)), "", DataRowVersion.Proposed, FoundationConnstr.UserName)
                                        };
                    
                    string selStr = "GS_ProjRation_Select";
                    // Loads the rations linked to the source price, oldID, under the current user
                    // name.
                    DataSet selDataSet = TheModule.ExecuteDataset(selStr,selParam);
                     
                    foreach(DataRow drow in selDataSet.Tables[0].Rows)
                    {										
                        string amount = drow["amount"].ToString();
                        object RefRationID = null;
                        RefRationID = drow["rationid"];						
                        // Each ration row is pointed at the new price before it is inserted again,
                        // and its new @RationID is read back the same way.
                        drow[PrjPriceRationCols.PriceID] = RationID;

                        SqlParameter[] insertParamRation = ParameterDefine.get_INSERT_PriceRation(drow);
                        TheModule.ExecuteDataset(CommandType.StoredProcedure,"GS_ProjRation_Insert",insertParamRation);
						
                        object RationID11=null;
						
                        for(int i=0;i<insertParamRation.Length;i++)
                        {
                            string parammeterName = insertParamRation[i].ParameterName;
                            if (parammeterName.Trim().Equals("@RationID"))
                                RationID11 = insertParamRation[i].Value;
                        }

						
                        #region 复制定额明细
                        //复制定额明细
                        string strInsert = @"insert into dbo.ProjRationDetail 
(RationID,SmallOrder,GljCode,Unit,Price,LimitPrice,OldAmount,ChangeFormula,NewAmount,FeeRate,Team,CalState,Memo,GljSort,Symbol,GljCodeLog,UnitLog,NewAmountLog,ChangeFormulaLog,FeeRateLog,GljSortLog)
select {0},SmallOrder,GljCode,Unit,Price,LimitPrice,OldAmount,ChangeFormula,NewAmount,FeeRate,Team,CalState,Memo,GljSort,Symbol,GljCodeLog,UnitLog,NewAmountLog,ChangeFormulaLog,FeeRateLog,GljSortLog from dbo.ProjRationDetail where rationid={1} ";
                        // Copies every detail row of the source ration (RefRationID) under the new
                        // ration id.
                        strInsert = string.Format(strInsert,RationID11,RefRationID);
                        TheModule.ExecuteNonQuery(CommandType.Text,strInsert);
                        #endregion
                    }

                    #region 复制单价明细
                    //复制单价明细
                    string strPriceInsert = "insert into dbo.ProjPricedetail (priceid,smallorder,gljcode,unit,limitprice,amount,gljsort)"
                        +"select {0},smallorder,gljcode,unit,limitprice,amount,gljsort from dbo.ProjPricedetail where priceid={1}";
                    // Copies the price's own detail rows from the old price id to the new one.
                    strPriceInsert = string.Format(strPriceInsert,RationID,oldID);
                    TheModule.ExecuteNonQuery(CommandType.Text,strPriceInsert);
                    #endregion
                }
                catch(Exception e)
                {
                    ExceptionFinction.HandleOtherExption(e,this);
                }
            }            
        }
        /// <summary>
        /// Works out the category from which module instance this object is. Any other instance
        /// gives 0, and ExportFile then selects no prices.
        /// </summary>
        private int GetPriceSort()
        {
            if (this == TheModule.m_prjPriceFoundation)
                return PriceType.IntConstruct;
            else if (this == TheModule.m_prjPriceSetup)
                return PriceType.IntInsatll;
            else if (this == TheModule.m_prjPriceSemi)
                return PriceType.IntSemi;
            else if (this == TheModule.m_prjPriceSsl)
                return PriceType.IntSsl;
            return 0;
        }
        /// <summary>
        /// Imports the three related tables in order. Table 0 holds prices, table 1 holds
        /// price–ration links keyed by the old PriceID, and table 2 holds ration details keyed by
        /// the old RationID. Each price gets a fresh code and the current user name. Its children
        /// are then pointed at the ids the database assigns.
        /// </summary>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            //单价编码是要循环填充的
            foreach (DataRow dr in dt.Tables[0].Rows)
            {
                // A detached copy is used so the source row keeps its old PriceID, which is still
                // needed to find the row's links in table 1.
                DataRow Ndr = dt.Tables[0].NewRow();
                for (int i = 0; i < dr.ItemArray.Length; i++)
                    Ndr[i] = dr[i];
                // insertCommand is built from the unchanged copy, and insertCommand1 from the copy
                // with the new code and user. ImportRecord gets both, and the state it returns
                // decides which command's @PriceID output holds the id actually used.
                SqlCommand insertCommand = Get_InsertCommand(Ndr);
                string pricecode = null;
                if (this == TheModule.m_prjPriceFoundation)
                    pricecode = getPriceCode("C");
                if (this == TheModule.m_prjPriceSetup)
                    pricecode = getPriceCode("I");
                if (this == TheModule.m_prjPriceSemi)
                    pricecode = getPriceCode("R");
                if (this == TheModule.m_prjPriceSsl)
                    pricecode =getPriceCode("SSL");
                Ndr[PrjPriceCols.PriceCode] = pricecode;
                Ndr[PrjPriceCols.UserName] = UserName;
                //用更改后的导入
                SqlCommand insertCommand1 = Get_InsertCommand(Ndr);
                int State = ImportExportFunction.ImportRecord(insertCommand, insertCommand1, insertCommand1, ref ImportOption);

                #region Import ProjPriceandration
                //获取相应的priceid和rationid
                object priceid = null;
                if (State != ImportAction.Insert)
                    priceid = insertCommand1.Parameters["@PriceID"].Value;
                else
                    priceid = insertCommand.Parameters["@PriceID"].Value;
                string strLoc = "PriceID ={0}";
                strLoc = string.Format(strLoc, dr[PrjPriceCols.PriceID]);
                // Finds the links that belonged to the old price id.
                DataRow[] drs = dt.Tables[1].Select(strLoc);
                foreach (DataRow PriceRationDataRow in drs)
                {
                    PriceRationDataRow[PrjPriceRationCols.PriceID] = priceid;
                    SqlCommand RationCommand = TheModule.m_prjPriceRationFoundation.Get_InsertCommand(PriceRationDataRow);
                    ImportExportFunction.ImportRecord(RationCommand, null, null, ref ImportOption);
                    strLoc = "RationID={0}";
                    strLoc = string.Format(strLoc, PriceRationDataRow[PrjPriceRationCols.RationID]);
                    DataRow[] RationDataRows = dt.Tables[2].Select(strLoc);
                    //获取
                    object RationID = RationCommand.Parameters["@RationID"].Value;
                    foreach (DataRow RationDataRow in RationDataRows)
                    {
                        RationDataRow[PrjRationFetailCols.RationID] = RationID;
                        RationCommand =TheModule. m_prjRationDetailFoundation.Get_InsertCommand(RationDataRow);
                        // Turns the detail insert command into a text call of the form "procedure
                        // @p ='value', ...". Quotes inside values are doubled, boolean values
                        // shown as True/False become 1/0, and the trailing comma is cut off.
                        strLoc = RationCommand.CommandText;
                        foreach (SqlParameter sqlparame in RationCommand.Parameters)
                        {
                            strLoc +=" " + sqlparame.ParameterName + " ='"+ Convert.ToString(sqlparame.Value).Replace("'", "''")+"',";
                        }
                        strLoc = strLoc.Replace("False", "0").Replace("True", "1");
                        strLoc = strLoc.Substring(0, strLoc.Length - 1);
                        TheModule.ExecuteNonQuery(CommandType.Text, strLoc);
                    }
                    // Rows already imported are removed from tables 2 and 1, so each link and
                    // detail row is handled only once across the outer loop.
                    foreach (DataRow row in RationDataRows)
                        dt.Tables[2].Rows.Remove(row);
                 }
                foreach (DataRow row in drs)
                    dt.Tables[1].Rows.Remove(row);
                #endregion
            }
            return true;
        }
        /// <summary>
        /// 还要导出单价定额信息，因此特殊导出
        /// </summary>
        /// <returns>返回要导出的dataset</returns>
        public override DataSet ExportFile(string exportDb)
        {
            // Before export, table rows that point at price ids no longer in ProjPrice are reset
            // to -1 with an empty code, in both ProjTable and ProjTableCompare.
            string strInit = "Update dbo.ProjTable set PriceID=-1, PriceCode='' where PriceID not in( select PriceID  from dbo.ProjPrice) ";
            string updatetablecompareStr = "Update dbo.ProjTableCompare set PriceID=-1, PriceCode='' where PriceID not in( select PriceID  from dbo.ProjPrice) ";
            TheModule.ExecuteNonQuery(CommandType.Text, strInit);
            TheModule.ExecuteNonQuery(CommandType.Text, updatetablecompareStr);
            string currentDb = TheModule.Connection.Database;
            try
            {
                //导出单价
                string ExportStr = "SELECT CAST(1 AS BIT) as allowEdit,SmallOrder,PriceID,PriceCode,Name,Unit,Price,FeeSortID,ConstructPlan,ManualNum, MaterialNum, MachineNum,PriceSort,UserName"
                    + "	FROM {0}.DBO.ProjPrice where {1} & isnull(PriceSort,0)<>0;";
                //导出单价定额关联信息
                ExportStr += "SELECT MAIN.*, AM.LinkAcount "
                + "FROM (SELECT	"
                + "		PR.PriceID,	PR.RationID,CAST(1 AS BIT) as AllowEdit,R.[RationCode],R.[Name],R.[Spell],R.[Unit],PR.[ChangeFormula],PR.[Amount],R.[ManualNum],R.[MaterialNum],R.[MachineNum],R.[Memo],R.[SubPrice],'' as RationSort, "
                + "		-999 as GljType  FROM {0}.[dbo].[ProjPriceAndRation] AS PR, {0}.[dbo].[ProjRation] AS R "
                + "							WHERE PR.PriceId in (select PriceID from {0}.Dbo.ProjPrice where PriceSort={1}) AND R.RationID = PR.RationID	"
                + "							) AS MAIN  LEFT JOIN "
                + "(SELECT RationID,COUNT(*) AS LinkAcount FROM {0}.[dbo].[ProjPriceAndRation]  GROUP BY RationID) AS AM  "
                + "ON MAIN.RationID = AM.RationID ORDER BY MAIN.[RationID] ASC  ";
                //导出定额明细			
				ExportStr+="exec {0}.dbo.GS_ProjRationDetail_SelectAllWRationIDLogic -9999";
                string tempDb = "";
                // A blank or null exportDb means the query reads from the database of the current
                // connection.
                if (exportDb != null && exportDb.Trim().Length > 0)
                    tempDb = exportDb;
                else
                    tempDb = TheModule.Connection.Database;
                ExportStr = string.Format(ExportStr, tempDb, GetPriceSort());
                DataSet returnDataSet = TheModule.ExecuteDataset(CommandType.Text, ExportStr);
                foreach (DataRow dr in returnDataSet.Tables[1].Rows)
                {
                    ExportStr = "{0}.dbo.GS_ProjRationDetail_SelectAllWRationIDLogic {1}";
                    ExportStr = string.Format(ExportStr,tempDb, dr[PrjPriceRationCols.RationID]);
                    DataSet tempDataSet = TheModule.ExecuteDataset(CommandType.Text, ExportStr);
                    // Copies each detail row into table 2 and accepts it, so the exported rows
                    // carry no pending changes.
                    foreach (DataRow ddr in tempDataSet.Tables[0].Rows)
                    {
                        DataRow rddr = returnDataSet.Tables[2].NewRow();
                        for (int i = 0; i < ddr.ItemArray.Length; i++)
                            rddr[i] = ddr[i];
                        returnDataSet.Tables[2].Rows.Add(rddr);
                        rddr.AcceptChanges();
                    }
                }
                return returnDataSet;
            }
            finally
            {}
        }
        public void COMM_TREE_MOVEUP_Click(object sender, ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;
            moveupOrdown(true);
        }
        //按照取费-》编号的顺序排列
        public void COMM_UNSort_Click(object sender, ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;
            //只对当前分类下的单价进行排序
            int sortid = Int32.Parse(TheGrid.UserData.ToString());
            DialogResult dlgresult = MessageBox.Show("单价排序处理，点击【是】按照取费排序，点击【否】按照编号排序，点击【取消】放弃操作！",
                "提示", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3);
            if (dlgresult == DialogResult.Yes)
                TheModule.ExecuteNonQuery(CommandType.Text, 
                    string.Format(VbLibrary.Resource.Items["20081117_PriceSmallorder"], sortid));
            else if (dlgresult == DialogResult.No)
                TheModule.ExecuteNonQuery(CommandType.Text,
                    string.Format(VbLibrary.Resource.Items["20161206_Price_order"], sortid));
            TheGrid.UpdateData(true, null, null);
        }
        public void COMM_TREE_MOVEDOWN_Click(object sender, ClickEventArgs e)
        {
            if (!TheGrid.IsSelectionValid())
                return;
            moveupOrdown(false);
        }
        /// <summary>
        /// Moves the selected block of rows one place up or down by rewriting SmallOrder and then
        /// reloading. Any failure is ignored.
        /// </summary>
        private void moveupOrdown(bool up)
        {
            try
            {
                //数据可能有错
                for (int i = TheGrid.Rows.Fixed; i < TheGrid.Rows.Count; i++)
                {
                    int smalli = CommonCSharp.Function.ToInt(TheGrid[i, TheGrid.ColFixed + PrjPriceCols.SmallOrder], -1, false);
                    if (i != smalli)
                        TheGrid[i, TheGrid.ColFixed + PrjPriceCols.SmallOrder, true] = i;
                }
                //上移过程
                int topi = 0, bottomi = 0;
                CellRange range = TheGrid.Selection;
                topi = range.TopRow;
                bottomi = range.BottomRow;
                if (up)
                {
                    // Example moving rows 3–4 up: row 2 gets 4 and rows 3 and 4 get 2 and 3, so
                    // after the reload the block sits at rows 2–3 and the selection follows it.
                    TheGrid[topi - 1, TheGrid.ColFixed + PrjPriceCols.SmallOrder, true] = bottomi;
                    for (int i = topi; i <= bottomi; i++)
                        TheGrid[i, TheGrid.ColFixed + PrjPriceCols.SmallOrder, true] = i - 1;
                    TheGrid.UpdateData(true,null,null);
                    TheGrid.Select(TheGrid.GetCellRange(topi - 1, range.c1, bottomi - 1, range.c2));
                }
                else
                {
                    // Moving down is the mirror case: the row below gets topi and each selected
                    // row gets i + 1.
                    TheGrid[bottomi + 1, TheGrid.ColFixed + PrjPriceCols.SmallOrder, true] = topi;
                    for (int i = topi; i <= bottomi; i++)
                        TheGrid[i, TheGrid.ColFixed + PrjPriceCols.SmallOrder, true] = i + 1;
                    TheGrid.UpdateData(true,null,null);
                    TheGrid.Select(TheGrid.GetCellRange(topi + 1, range.c1, bottomi + 1, range.c2));
                }
            }
            catch (Exception)
            { }
        }
        /// <summary>
        /// Jumps to a price in the grid for its category. Type 8 uses the SSL price grid, 1 the
        /// foundation grid, 2 the setup grid and 4 the semi grid, each on its own tab. Any other
        /// type leaves an empty new grid to search.
        /// </summary>
        public void SelPrice(int PriceID, int PriceType)
        {
            BaseGrid grid=new BaseGrid();
            if (PriceType == 8)
            {                
                TheItemForm.tabControl.SelectedIndex = 1;
                TheItemForm.ctrlBasePrice.CrownBasePrice.SelectedIndex=5;
                grid = TheModule.m_prjPriceSsl.TheGrid;
            }
            else if (PriceType == 1)
            {               
                TheItemForm.tabControl.SelectedIndex = 2;
                TheItemForm.ctrlPrjEngineerMain.CrownEngineerMain.SelectedIndex=0;
                grid=TheModule.m_prjPriceFoundation.TheGrid;
            }
            else if (PriceType == 2)
            {
                TheItemForm.tabControl.SelectedIndex = 2;
                TheItemForm.ctrlPrjEngineerMain.CrownEngineerMain.SelectedIndex=1;
                grid=TheModule.m_prjPriceSetup.TheGrid;
            }
            else if (PriceType == 4)
            {
                TheItemForm.tabControl.SelectedIndex = 2;
                TheItemForm.ctrlPrjEngineerMain.CrownEngineerMain.SelectedIndex=2;
                grid=TheModule.m_prjPriceSemi.TheGrid;
            }
            CheckBox bc = (CheckBox)TheGrid.UserData4;
            // Clears this grid's "show used only" box so the full list is shown before the search.
            bc.Checked = false;            
            int row = grid.FindRow(PriceID, grid.Rows.Fixed, grid.ColFixed+PrjPriceCols.PriceID, false);
            if (row >= grid.Rows.Fixed)
            {
                grid.Row = row;
                grid.TopRow = row;
            }
        }
        //根据定额id号，添加该定额的选用单价
        public DataTable GetSelPrice(object code)
        {
            //修改Amount 来判断选用的单价        
            string strSeldRationDetail = string.Format("select PriceId, PriceSort, PriceCode as 编号, Name as 名称, Unit as 单位 from dbo.projprice where priceid in (select distinct(priceid) from projpriceandration where rationid in (select distinct(rationid) from projrationdetail where gljcode='{0}' and not (symbol=4 or (calstate=0 and Rtrim(ltrim(team)) <>'')))) ORDER BY PriceSort,Smallorder",
                code.ToString().Replace("'", "''"));
            DataSet dataSet = TheModule.ExecuteDataset(CommandType.Text, strSeldRationDetail);           
            return dataSet.Tables[0];
        }
        /// <summary>
        /// When checked, removes every row whose price is not in use. Rows are removed from the
        /// bottom up, so the removals do not shift indexes still to be visited. When unchecked, the
        /// grid is reloaded with the category and the user name.
        /// </summary>
        public void ckbShowUsed_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox ckb = (CheckBox)TheGrid.UserData4;
            if (ckb.Checked)
            {
                //只显示已经引用单价
                for (int i = TheGrid.Rows.Count - 1; i > -1; i--)
                {                    
                    int id = CommonCSharp.Function.ToInt(TheGrid[i, TheGrid.ColFixed+PrjPriceCols.PriceID],-1,false);
                    if (id == -1)
                        continue;
                    if (!isUsed(id))
                        TheGrid.RemoveItem(i);
                }
            }
            else
            {
                //显示所有单价
                object[] userData={int.Parse(TheGrid.UserData.ToString()),UserName};
                TheGrid.UpdateData(true,userData,null);
            }
        }
        /// <summary>
        /// Runs the full GetUsedPrice query on each call and scans it for the id.
        /// </summary>
        public bool isUsed(int id)
        {
            bool result=false;
            DataTable dt=GetUsedPrice();
            for(int i=0;i<dt.Rows.Count;i++)
                if(id==int.Parse(dt.Rows[i][0].ToString()))
                {
                    result=true;
                    break;
                }
            return result;
        }
        /// <summary>
        /// A price counts as used if the SSL table references it in either price column, if a
        /// project table row references it, or if its code appears as a detail material code
        /// starting with R.
        /// </summary>
        public DataTable GetUsedPrice()
        {
            string sql="select priceid from dbo.PriceSslTable where priceid<>-1 " +
                "union select priceQlid from dbo.PriceSslTable where priceQlid<>-1 " +
                "union select priceid from dbo.ProjTable where priceid<>-1 " +
                "union select priceid from dbo.ProjPrice where pricecode in( select gljcode from dbo.ProjRationdetail where gljcode like'R%')";
            DataTable dt=TheModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
            return dt;
        }
        #region 估价扩大金额提示
        /// <summary>
        /// Returns true when the price has detail rows with gljsort 16 but its fee sort lacks a
        /// working setup for them. That happens when no fee item has the semi-price placeholder as
        /// its calbase, or when such an item exists but no other item's calbase mentions its name.
        /// Example: an item named "X" with the placeholder base, plus another item whose base
        /// contains "X", gives false.
        /// </summary>
        public bool GetSemiPriceFeeWrong(object PriceID,object FeeSortID)
        {
            //1 判断当前单价中是否有中间单价引用
            string sql="select count(*) from dbo.ProjPriceDetail where priceid={0} and gljsort=16";
            int n_semi=CommonCSharp.Function.ToInt(TheModule.ExecuteScalar(CommandType.Text,string.Format(sql,PriceID)),0,false);
            if (n_semi <= 0)
                return false;
            else
            {
                //2 判断当前取费中是否有关于中间单价的费用计算
                string sql1="select top 1  name from ItemFetchFee where feesortid="+FeeSortID.ToString()+" and calbase = '{中间单价}' ";
                object n1_semi=TheModule.ExecuteScalar(CommandType.Text,sql1);
                if (n1_semi == null)
                    return true;
                else
                {
                    string sql2="select count(*) from ItemFetchFee where feesortid="+FeeSortID.ToString()
                        +" and calbase  like '%"+n1_semi.ToString().Replace("'", "''")+"%' and calbase<>'{中间单价}' ";
                    object n2_semi=TheModule.ExecuteScalar(CommandType.Text,sql2);
                    if (CommonCSharp.Function.ToInt(n2_semi,0,false) <= 0)
                        return true;
                    else
                        return false;
                }
            }
        }
        /// <summary>
        /// Same two-step check as GetSemiPriceFeeWrong for the estimate-enlargement placeholder,
        /// but it does not depend on the price's detail rows.
        /// </summary>
        public bool GetGuSAddWrong(object FeeSortID)
        {
            //判断当前取费中是否有关于估算扩大的取费计算
            string sql1="select top 1  name from ItemFetchFee where feesortid="+FeeSortID.ToString()+" and calbase = '{估算扩大}' ";
            object n1_semi=TheModule.ExecuteScalar(CommandType.Text,sql1);
            if (n1_semi == null)
                return true;
            else
            {
                string sql2="select count(*) from ItemFetchFee where feesortid="+FeeSortID.ToString()
                        +" and calbase  like '%"+n1_semi.ToString().Replace("'", "''")+"%' and calbase<>'{估算扩大}' ";
                object n2_semi=TheModule.ExecuteScalar(CommandType.Text,sql2);
                if (CommonCSharp.Function.ToInt(n2_semi,0,false) <= 0)
                    return true;
                else
                    return false;
            }
        }
        /// <summary>
        /// Move up needs a selection below the first data row. Move down is enabled while BottomRow
        /// &lt; Rows.Count - Rows.Fixed: with one fixed row and 10 rows, a selection ending at row
        /// 9 disables it. An invalid selection disables both commands and the detail command.
        /// </summary>
        public override void UpdateCommandsStatus()
        {
            base.UpdateCommandsStatus ();
            TheGrid.UIElement.COMM_TREE_MOVEUP.Enabled = TheGrid.Selection.TopRow > TheGrid.Rows.Fixed;
            TheGrid.UIElement.COMM_TREE_MOVEDOWN.Enabled = TheGrid.Selection.BottomRow < TheGrid.Rows.Count - TheGrid.Rows.Fixed;
            if (!TheGrid.IsSelectionValid())
            {
                TheGrid.UIElement.COMM_TREE_MOVEUP.Enabled = false;
                TheGrid.UIElement.COMM_TREE_MOVEDOWN.Enabled = false;
            }
            TheGrid.UIElement.COMM_GOTODETAIL.Enabled = TheGrid.IsSelectionValid();
        }
        #endregion

        /// <summary>
        /// Shows the references for the current price. Category 8 stops here. Others open a
        /// non-modal dialog combining the foundation step list for the price id with prices that
        /// use this code, always looked up through the foundation price module.
        /// </summary>
        public override void OnAfterGotoDetailClicked()
        {
            base.OnAfterGotoDetailClicked ();
            object pcode = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.PriceCode];
            string pcname = TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.Name].ToString();
            object priceid= TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.PriceID];
            int pricetype=(int)TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjPriceCols.PriceSort];
            if (pricetype == 8)              
                return;
            //检查当前单价是否有引用            
            Dialog.dlgGljMate dlg = new ZalbeRex.Dialog.dlgGljMate(TheModule.m_PrjStepFundation.GetListInPrice(priceid),
                TheModule.m_prjPriceFoundation.GetSelPrice(pcode), TheModule,pcname);
            dlg.Show();
        }
    }
}
