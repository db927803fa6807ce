/*
 * Maintains supplementary ration records in dbo.AppendRation and their detail lines in
 * dbo.AppendRationDetail through two grid data-access classes built on PrjDataAccess.
 * PrjAppendration drives the master grid. It builds the stored-procedure commands, generates new
 * codes from the highest existing number or suffix, and blocks deletion of codes referenced by
 * ProjRation. It also copies and pastes rows together with their detail lines, and exports and
 * imports both tables as one two-table DataSet. PrjappendRationdetail drives the child grid: it
 * reloads when the master selection changes, and after edits, inserts and deletes it writes a cost
 * summary back into the master row's memo column.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using System.Windows.Forms;
using ZalbeRex.Function;
using ZalbeRex.Dialog;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using C1.Win.C1Command;
namespace ZalbeRex.AppendRation
{
	/// <summary>
	/// Master-grid access for supplementary rations: CRUD goes through stored procedures, while
	/// code generation, reference checks, paste and detail copying use inline SQL through
	/// TheModule.
	/// </summary>
	public class PrjAppendration : PrjDataAccess
	{
		public PrjAppendration()
		{
			GridCaption = "定额编号|名称|Spell|单位|描述";

		}


		/// <summary>
		/// One frozen column; by the caption order that is the code column, so it stays visible
		/// while scrolling.
		/// </summary>
		public override int DataColFrozen{get{return 1;}}// 冻结列数
		/// <summary>
		/// The row argument is ignored, so the stored procedure always returns every supplementary
		/// ration.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
				SqlCommand mycommand = new SqlCommand();
				mycommand.Connection = m_Connection;
				mycommand.CommandType = CommandType.StoredProcedure;
				mycommand.CommandText = "GS_AppendRation_SelectAll";
				return mycommand;
		}

		public override SqlCommand Get_UpdateCommand(object row)
		{			
			SqlCommand  mycommand = new SqlCommand();

			mycommand.Connection = m_Connection;
			mycommand.CommandType = CommandType.StoredProcedure;
			mycommand.CommandText = "[DBO].[GS_AppendRation_Update]".Trim();

			// ParameterDefine builds the parameter set from the row; each parameter is attached to
			// the command in order.
			SqlParameter[] parameters = ParameterDefine.get_UPDATE_AppenRationMain(row);
			for( int i = 0;i < parameters.Length;i ++)
			{
				mycommand.Parameters.Add(parameters[i]);
			}
			return mycommand;
		}
		public override SqlCommand Get_DeleteCommand(object row)
		{			
			SqlCommand mycommand = new SqlCommand();

			mycommand.Connection = m_Connection;
			mycommand.CommandType = CommandType.StoredProcedure;
			mycommand.CommandText = "[DBO].[GS_AppendRation_Delete]";

			SqlParameter[] parameters = ParameterDefine.get_Delete_AppendRationMain(row);
			for( int i = 0;i < parameters.Length;i ++)
			{
				mycommand.Parameters.Add(parameters[i]);
			}
			return mycommand;
		}
		public override SqlCommand Get_InsertCommand(object row)
		{		
			SqlCommand mycommand = new SqlCommand();

			mycommand.Connection = m_Connection;
			mycommand.CommandType = CommandType.StoredProcedure;
			mycommand.CommandText = "[DBO].[GS_AppendRation_Insert]";

			SqlParameter[] parameters = ParameterDefine.get_INSERT_AppendRationMain(row);
			for( int i = 0;i < parameters.Length;i ++)
			{
				mycommand.Parameters.Add(parameters[i]);
			}
			return mycommand;

		}

		
		/// <summary>
		/// Takes characters 3–6 of each code (LEFT 6 then RIGHT 4), keeps only four-character
		/// values between '0000' and '9999', and adds one to the maximum. For example, a highest
		/// code of BC0041 gives 41, then 42, and "0###" pads it to BC0042.
		/// </summary>
		private string getAutoGljCode()
		{
			object val = this.TheModule.ExecuteScalar(CommandType.Text, @"SELECT max(RIGHT(LEFT(AppendRationCode, 6), 4)) AS num 
 FROM dbo.AppendRation 
 WHERE RIGHT(LEFT(AppendRationCode, 6),4) BETWEEN '0000' and '9999'");
			int num = 0;
			// When the table has no matching codes the scalar is not a number, so Parse throws;
			// the exception goes to the shared handler and num stays 0, giving BC0001.
			try{num= int.Parse(val.ToString());}
			catch(Exception m){ExceptionFinction.HandleOtherExption(m);}
			return "BC"+ ((num+1).ToString("0###"));
			
		}
		
		
		/// <summary>
		/// 插入前设置数据
		/// </summary>
		/// <param name="dRow"></param>
		/// <param name="_gridRow"></param>
		/// <param name="colFixed"></param>
		public override void OnBeforeInsertFromUI(System.Data.DataRow dRow, C1.Win.C1FlexGrid.Row _gridRow, int colFixed, C1.Win.C1FlexGrid.Row parentGridRow, int parentColFixed, object UserData)
		{
			string gljcode=getAutoGljCode();//根据条件自动生成补充定额编号
			// Only the code, name and unit are copied from the grid row into the data row; grid
			// columns are offset by colFixed, data columns are not.
			if(dRow!=null )
			{
				dRow[PrjAppendrationCols.ColAppendRationCode]=_gridRow[colFixed+PrjAppendrationCols.ColAppendRationCode];
				dRow[PrjAppendrationCols.ColName]=_gridRow[colFixed+PrjAppendrationCols.ColName];
				dRow[PrjAppendrationCols.ColUnit]=_gridRow[colFixed+PrjAppendrationCols.ColUnit];
			}
		}
		
		/// <summary>
		/// Collects a new master row from the NewGljCode dialog instead of letting the user type
		/// into the grid. Both ref flags are always set to true, even when the dialog is cancelled.
		/// </summary>
		public override C1.Win.C1FlexGrid.Row GetGridRowFromAddForm(ZalbeRex.BaseGrid grid,
			ref bool isAdd,
			ref bool isNeedGljcode)
		{
			isNeedGljcode = true;
			isAdd = true;

			
			// The last fixed row serves as a holder for the dialog values, so no data row is
			// touched before the caller decides to add.
			C1.Win.C1FlexGrid.Row row=grid.Rows[grid.Rows.Fixed-1] ;

			ZalbeRex.Dialog.Common.NewGljCode newDlg= new ZalbeRex.Dialog.Common.NewGljCode(this.TheModule,32);
			newDlg.ShowDialog();
			
				
			// On cancel the method returns null; the holder row may still keep values from an
			// earlier dialog.
			if(newDlg.isCanAdd)
			{
					row[grid.ColFixed+PrjAppendrationCols.ColAppendRationCode]=newDlg._gljcode;
					row[grid.ColFixed+PrjAppendrationCols.ColName]=newDlg._name;
					row[grid.ColFixed+PrjAppendrationCols.ColUnit]=newDlg._unit;
				
				return row;
			}
			else
				return null;
		}

		

		/// <summary>
		/// 删除前，检查是否已经被引用
		/// </summary>
		/// <param name="grid"></param>
		/// <param name="row"></param>
		/// <param name="canDelete"></param>
		public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)
		{
			// The ProjRation lookup below decides canDelete in both branches, whatever the base
			// call left in it.
			base.OnBeforeDelete (grid, row, ref canDelete);

			string strSql = "select rationid from dbo.ProjRation where rationcode ='{0}'";
			// Single quotes in the code are doubled before the code is placed in the literal.
			strSql = string.Format(strSql,Convert.ToString(grid[row,grid.ColFixed+PrjAppendrationCols.ColAppendRationCode]).Replace("'","''"));
			// Any matching rationid means the code is in use; a null scalar means no project
			// ration refers to it.
			if(TheModule.ExecuteScalar(CommandType.Text,strSql) != null)
			{
				MessageBox.Show("补充定额已被引用，不能删除！","提示",MessageBoxButtons.OK,MessageBoxIcon.Information);
				canDelete = false;
			}
			else
				canDelete = true;
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);
			// The memo column is computed by the detail class from its lines, so direct edits are
			// refused.
			if(e.Col == grid.ColFixed + PrjAppendrationCols.Colmemo) e.Cancel = true;
		}

		/// <summary>
		/// Copies the selected grid rows, from Selection.TopRow to BottomRow inclusive, into a
		/// DataSet whose one table has the master schema. Each grid row must be bound to a
		/// DataRowView.
		/// </summary>
		public override void CopyTo(ref object copyToData)
		{
			base.CopyTo (ref copyToData);
			DataSet dt = new DataSet();
			DataTable dtable = this.TheDataTable.Clone();  //取的表结构
			System.Collections.ArrayList list = new System.Collections.ArrayList();
			//得到选择行
			int i = TheGrid.Selection.TopRow;
			while(i <= TheGrid.Selection.BottomRow)
			{		
				DataRowView tmprow=((DataRowView)(TheGrid.Rows[i].DataSource));			
				 dtable.ImportRow(tmprow.Row);	
				i ++;
			}
			// With no rows imported, copyToData keeps whatever the base call put there.
			if(dtable.Rows.Count <= 0) return;
			dt.Tables.Add(dtable);
			copyToData = dt;
		}

		/// <summary>
		/// Pastes each copied master row under a fresh code, inserts it, then duplicates the detail
		/// lines of the source code under the new code.
		/// </summary>
		public override void PasteFrom(DataSet dt)
		{
			base.PasteFrom (dt);
			foreach(DataRow tmprow in dt.Tables[0].Rows)
			{
				string str=tmprow[PrjAppendrationCols.ColAppendRationCode].ToString().Trim();
				string strAutoCode="";
				// A dot after the first character marks a suffixed code. The last two characters
				// are treated as the suffix, and the next free suffix under the same prefix is
				// used. For example, source BC0005.03 with a highest existing BC0005.07 gives
				// BC0005.08.
				if(str.IndexOf(".",0)>0)
				{
					string sql="select max(right(replace(AppendRationcode,' ',''),2)) from dbo.AppendRation where AppendRationcode like '"+str.Remove(str.Length-2,2).Replace("'","''")+"%'";
					 object valAuto=TheModule.ExecuteScalar(CommandType.Text,sql);
					// The -1 passed as fallback turns a missing maximum into suffix 00 after the
					// increment.
					int j = CommonCSharp.Function.ToInt(valAuto,-1,false);
					j++;
					strAutoCode=str.Remove(str.Length-2,2)+j.ToString("0#");
				}
				else
				{
					// An unsuffixed code gets a new ".NN" suffix. For example, BC0005 with no
					// BC0005.% rows yet becomes BC0005.00.
					string sql="select max(right(replace(AppendRationcode,' ',''),2)) from dbo.AppendRation where AppendRationcode like '"+str.Replace("'","''")+".%'";
					 object valAuto=TheModule.ExecuteScalar(CommandType.Text,sql);
					int j = CommonCSharp.Function.ToInt(valAuto,-1,false);
					j++;
					strAutoCode=str+"."+j.ToString("0#");
				}
			
				tmprow[PrjAppendrationCols.ColAppendRationCode] = strAutoCode;
				 // The master row must be saved before the detail copy below, and str still holds
				 // the source code for the copy's WHERE clause.
				 UpdateData(true,tmprow,System.Data.DataRowState.Added);
				 string fromsql="insert into AppendRationDetail(AppendRationCode,DetailCode,Unit,Amount,GljType)"+
                                " SELECT '" + tmprow[PrjAppendrationCols.ColAppendRationCode].ToString().Replace("'","''") + @"',DetailCode,Unit,Amount,GljType
 FROM AppendRationDetail where AppendRationCode='" + str.Replace("'","''")+ "'";
				TheModule.ExecuteNonQuery(CommandType.Text,fromsql);
			}
        }

        /// <summary>
        /// Returns one DataSet from a two-statement batch: Tables[0] holds the master rows from the
        /// stored procedure and Tables[1] the detail lines. This is the shape ImportFile reads.
        /// </summary>
        public override DataSet ExportFile(string exportDb)
        {
            string datadb = this.TheModule.Connection.Database;
            try
            {
                // Detail columns come out in the PrjAppendrationDetailCols order: Name is blank,
                // and price and limitprice are 0.
                string sql = @"{0}.Dbo.GS_AppendRation_SelectAll;SELECT M.[GljID],M.[AppendRationCode],M.[DetailCode],'' as Name,M.[Unit],0 as price ,0 as limitprice, M.[Amount],M.[GljType]
FROM {0}.[dbo].[AppendRationDetail] AS M ";//可导出客体信息表 同时也是导入表
                string databname = string.Empty;
                // A null or blank exportDb reads from the current connection's database.
                if (exportDb != null && exportDb.Trim().Length > 0) databname = exportDb;
                else databname = this.TheModule.Connection.Database;
                sql = string.Format(sql, databname);
                DataSet dt= this.TheModule.ExecuteDataset(CommandType.Text, sql);
                return dt;
            }
            finally
            {              
            }
        }

        /// <param name="dt">客体表的数据</param>
        public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
        {
            foreach (DataRow tmprow in dt.Tables[0].Rows)
            {
                // A detached copy of the row is used, so changing its code below leaves tmprow,
                // and the detail lookup keyed on tmprow, on the imported code.
                DataRow newRow = dt.Tables[0].NewRow();
 
                //直接赋值
                for (int i = 0; i < tmprow.ItemArray.Length; i++) newRow[i] = tmprow[i];

                // The insert and replace commands are built before the code is overwritten; the
                // insert-as-new command is built after it gets the generated code.
                SqlCommand insertCommand = Get_InsertCommand(newRow);
                SqlCommand replaceCommand = Get_UpdateCommand(newRow);

                // A new code is generated for every row, even when the chosen action does not use
                // it.
                string newCode = getAutoGljCode();
                newRow[PrjAppendrationCols.ColAppendRationCode] = newCode;
                SqlCommand insertNewCommand = Get_InsertCommand(newRow);


                object savedCode = null;
               

                // The returned action decides how this row's detail lines are written.
                int iret = ImportExportFunction.ImportRecord(insertCommand, replaceCommand, insertNewCommand, ref ImportOption, ref savedCode);
                DataRow[] childrecord = dt.Tables[1].Select("AppendRationCode='" + tmprow[PrjAppendrationCols.ColAppendRationCode].ToString() + "'");
                // 明细表只有新增和替换
                foreach (DataRow childRow in childrecord)
                {
                    if (iret == ImportAction.Insert)
                    {
                        insertCommand = TheModule.m_Prjappendrationdetail.Get_InsertCommand(childRow);
                        ImportExportFunction.ImportRecord(insertCommand, null, null, ref ImportOption, ref savedCode);
                    }
                    // On replace, each detail line is removed by code plus detail code before it
                    // is reinserted, so a line is replaced one for one rather than duplicated.
                    if (iret == ImportAction.Replace)
                    {
                        insertCommand = TheModule.m_Prjappendrationdetail.Get_InsertCommand(childRow);
                        string deletecommand = @"delete from [dbo].[AppendRationDetail] where AppendRationCode='{0}' and DetailCode='{1}'";
                        deletecommand = string.Format(deletecommand, tmprow[PrjAppendrationCols.ColAppendRationCode].ToString().Replace("'", "''"), childRow[PrjAppendrationDetailCols.ColDetailCode].ToString().Replace("'", "''"));
                        TheModule.ExecuteNonQuery(CommandType.Text, deletecommand);
                        ImportExportFunction.ImportRecord(insertCommand, null, null, ref ImportOption, ref savedCode);
                    }

                    // On insert-as-new, the detail lines are moved to the generated code so they
                    // follow the new master row.
                    if (iret == ImportAction.New)
                    {
                        childRow[PrjAppendrationDetailCols.ColAppendRationCode] = newCode;
                        insertCommand = TheModule.m_Prjappendrationdetail.Get_InsertCommand(childRow);
                        ImportExportFunction.ImportRecord(insertCommand, null, null, ref ImportOption, ref savedCode);
                    }
                }
                //导入后，删除已经被导入的子表行，避免快速通道模式下子表出现重复记录
                foreach (DataRow childRow in childrecord)
                    dt.Tables[1].Rows.Remove(childRow);

                

            }
            return true;
             
        }

        /// <summary>
        /// Creates a supplementary ration from an intermediate unit price chosen in the shared
        /// detail dialog. The new code is "BC" plus the price code plus the next two-digit suffix;
        /// for example, price code 12 with BC12.00 existing gives BC12.01. The detail lines are the
        /// price's ration materials summed per material.
        /// </summary>
        public void COMM_IMPORT_FROMBASERATION_Click(object sender, ClickEventArgs e)
        {
           
            ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail sel=null;
            try
            {
                if (sel == null)
                {
                    // TheDialog is a shared instance, so every setting it uses is reset here
                    // before showing.
                    sel = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
                    sel.PageVisible = ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Semi;
                    sel.Name = "中间单价";
                    sel.RationSort = this.TheGlobalRationSort;
                    ZalbeRex.Dialog.DlgInsertDetail.StructForSelect ssel = new ZalbeRex.Dialog.DlgInsertDetail.StructForSelect();
                    ssel.gljCode = "";
                    ssel.selfTableGlJcode = "gljcode";
                    ssel.ISZero = ZalbeRex.Dialog.DlgInsertDetail.ZeroFlag.DontShowZero;
                    ssel.ISLike = ZalbeRex.Dialog.DlgInsertDetail.LikeFlag.NotLike;
                    ssel.TableName = "PriceMachineDetail";
                    ssel.SelectType = 1;
                    ssel.TableColGlj = "detailcode";
                    ssel.SelWhere = null;
                    sel.SelectFlag = ssel;
                    sel.IsReplace = true;
                    if (sel.TheModule == null) sel.TheModule = this.TheModule;
                    ZalbeRex.Dialog.DlgInsertDetail.StructSelectedColsFilter colselecter = new ZalbeRex.Dialog.DlgInsertDetail.StructSelectedColsFilter();
                    colselecter.ShowEdrl = false;
                    colselecter.ShowType = false;
                    colselecter.ShowPrice = false;
                    sel.SelectedColsFilter = colselecter;
                }


                sel.ShowDialog();
                if (sel.DialogResult == DialogResult.OK)
                {
                    DataTable dtable = sel.TheSelectedTable;
                    // Only the first selected row is used; selecting nothing leaves Rows[0]
                    // missing, and the resulting exception goes to the handler below.
                    string retcode = dtable.Rows[0]["代号"].ToString();
                    

                    string newCode = "BC" + retcode;
                    string sql = "select max(right(replace(AppendRationcode,' ',''),2)) from dbo.AppendRation where AppendRationcode like 'BC" + retcode.Replace("'", "''") + ".%'";
                     object valAuto=this.TheModule.ExecuteScalar(CommandType.Text,sql);
                    int j = CommonCSharp.Function.ToInt(valAuto,-1,false);
                    j++;
                    newCode = newCode + "." + j.ToString("0#");

                   sql = @"insert into dbo.AppendRation (AppendRationcode,Name,Unit) values('{0}','{1}','{2}')";
                    string sql1="select unit from ProjPrice where pricecode='{0}'";
                    sql1=string.Format(sql1,retcode.Replace("'", "''"));
                   // The unit comes from ProjPrice for the chosen code; if no price row exists,
                   // Convert.ToString turns the null into an empty unit.
                   sql = string.Format(sql,newCode.Replace("'", "''"), dtable.Rows[0]["名称"].ToString().Replace("'", "''") ,Convert.ToString(TheModule.ExecuteScalar(CommandType.Text,sql1)).Replace("'", "''"));
                    this.TheModule.ExecuteNonQuery(CommandType.Text, sql);


                    // Each detail amount is the sum over the price's rations of ration amount
                    // times line amount, grouped by material code, sort and unit. Team lines count
                    // only when CalState is 1.
                    sql = @"insert into dbo.AppendRationDetail( AppendRationcode,DetailCode,Unit,Amount,GljType)  
select  '{0}' as AppendRationcode ,
 PD.gljcode,PD.unit, sum(PR.Amount*PD.newamount),PD.gljsort
from  dbo.Projration R ,dbo.ProjPrice P,dbo.ProjPriceandration  PR ,dbo.Projrationdetail PD 
 where PR.priceid=P.priceid and PD.rationid =PR.rationid  and P.pricecode='{1}' and R.rationid =PR.rationid  and (PD.team=''or (PD.team<>'' and PD.CalState=1))
group by PD.gljcode,PD.gljsort,PD.unit ";

                    sql = string.Format(sql, newCode.Replace("'", "''"), retcode.Replace("'", "''"));
                    this.TheModule.ExecuteNonQuery(CommandType.Text, sql);

                    // Reloads the master grid, then moves the cursor to the row holding the new
                    // code.
                    this.TheGrid.UpdateData(true, null, null);
                    TheGrid.Row =TheGrid.FindRow(newCode, this.TheGrid.Rows.Fixed, this.TheGrid.ColFixed + PrjAppendrationCols.ColAppendRationCode, true, true, false);

                }


            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex);
            }
        }
	}





	/// <summary>
	/// Column indexes of the detail grid. They follow GridCaption and the column order of the
	/// ExportFile detail query.
	/// </summary>
	public class PrjAppendrationDetailCols
	{
		public static int ColGljId=0;
		public static int ColAppendRationCode=1;
		public static int ColDetailCode=2;
		public static int ColName=3;
		public static int ColUnit=4;
		public static int ColPrice=5;
		public static int CollimitPrice=6;
		public static int ColAmount=7;
		public static int ColGljType=8;
	}
    /// <summary>
    /// Child-grid access for detail lines. It reloads when the master row changes and keeps the
    /// master memo column in step with the lines.
    /// </summary>
    public class PrjappendRationdetail : PrjDataAccess
    {
        public PrjappendRationdetail()
        {
            GridCaption = "gljid|Rationcode|代号|名称|单位|价格|limitpricee|数量|类型";
            // Column 0 (gljid) is registered as the row ID column.
            this.m_ColIdex = new ColIdexs();
            this.m_ColIdex.ID=0;
        }

        /// <summary>
        /// The first three columns (id, parent code, detail code) stay visible while scrolling.
        /// </summary>
        public override int DataColFrozen { get { return 3; } }// 冻结列数
        public override SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand mycommand = new SqlCommand();
            mycommand.Connection = m_Connection;
            mycommand.CommandType = CommandType.StoredProcedure;
            mycommand.CommandText = "GS_AppendRationDetail_SelectAllWAppendRationCodeLogic";
            // The parameters come from whatever the caller passes as row; OnParentGrid_SelChange
            // loads the grid with the master row's code.
            SqlParameter[] parameters = ParameterDefine.get_SELECT_appdrationdetail(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mycommand.Parameters.Add(parameters[i]);
            }

            return mycommand;
        }

        public override SqlCommand Get_UpdateCommand(object row)
        {
            SqlCommand mycommand = new SqlCommand();

            mycommand.Connection = m_Connection;
            mycommand.CommandType = CommandType.StoredProcedure;
            mycommand.CommandText = "[DBO].[GS_AppendRationDetail_Update]".Trim();

            SqlParameter[] parameters = ParameterDefine.get_UPDATE_appdrationdetail(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mycommand.Parameters.Add(parameters[i]);
            }
            return mycommand;
        }
        public override SqlCommand Get_DeleteCommand(object row)
        {
            SqlCommand mycommand = new SqlCommand();

            mycommand.Connection = m_Connection;
            mycommand.CommandType = CommandType.StoredProcedure;
            mycommand.CommandText = "[DBO].[GS_AppendRationDetail_Delete]";

            SqlParameter[] parameters = ParameterDefine.get_DELETE_appdrationdetail(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mycommand.Parameters.Add(parameters[i]);
            }
            return mycommand;
        }
        public override SqlCommand Get_InsertCommand(object row)
        {
            SqlCommand mycommand = new SqlCommand();

            mycommand.Connection = m_Connection;
            mycommand.CommandType = CommandType.StoredProcedure;
            mycommand.CommandText = "[DBO].[GS_AppendRationDetail_Insert]";
            SqlParameter[] parameters = ParameterDefine.get_INSERT_appdrationdetail(row);
            for (int i = 0; i < parameters.Length; i++)
            {
                mycommand.Parameters.Add(parameters[i]);
            }
            return mycommand;

        }
        public override void OnParentGrid_SelChange(ZalbeRex.BaseGrid grid, ZalbeRex.BaseGrid theGrid)
        {
            if (grid == null) return;
            // Does nothing when the master cursor is on a fixed row or past the last row.
            if (grid.Row < grid.Rows.Fixed || grid.Row >= grid.Rows.Count) return;

            C1.Win.C1FlexGrid.Row r = grid.Rows[grid.Row];
            try
            {
                // The memo must be computed after this reload, because setParentGridmemo reads
                // TheGrid, which then holds the new master row's lines.
                TheGrid.UpdateData(true, r[grid.ColFixed + PrjAppendrationCols.ColAppendRationCode], null);

                grid[grid.Row, grid.ColFixed + PrjAppendrationCols.Colmemo] = setParentGridmemo();
               
            }
            catch (Exception ex) { ExceptionFinction.HandleOtherExption(ex); }

        }

		public override void AfterEdit(ZalbeRex.BaseGrid grid, RowColEventArgs e)
		{
			base.AfterEdit (grid, e);
			try
			{
				// Exceptions are swallowed, so a failed refresh leaves the master memo as it was.
				grid.ParentGrid[grid.ParentGrid.Row,grid.ColFixed+PrjAppendrationCols.Colmemo] = setParentGridmemo(); 
			}
			catch(Exception){}
		}

		public override void OnAfterDeleteRows(ZalbeRex.BaseGrid grid, int row)
		{
			base.OnAfterDeleteRows (grid, row);
			try
			{
				grid.ParentGrid[grid.ParentGrid.Row,grid.ColFixed+PrjAppendrationCols.Colmemo] = setParentGridmemo(); 
			}
			catch(Exception){}
		}

		public override void OnAfterInsertRow(ZalbeRex.BaseGrid grid, DataRow row)
		{
			try
			{
				grid.ParentGrid[grid.ParentGrid.Row,grid.ColFixed+PrjAppendrationCols.Colmemo] = setParentGridmemo(); 
			}
			catch(Exception){}
		}
		/// <summary>
		/// Builds the master memo by walking every data row of TheGrid and adding price times
		/// amount into one bucket per type. Rows whose unit is "%" add their amount instead, to the
		/// percent buckets. An unreadable type counts as 1. For example, a manual 10×3, a material
		/// with unit % and amount 5, and a machine 20×0.5 give "人工：30  材料(%)：5 机械：10 ".
		/// </summary>
		private string setParentGridmemo()
		{
			
			double dRenGongprice=0;//人工费
			double dCaiLiaoprice=0;//材料费
			double dMechineprice=0;//机械费
			double dDuiheprice=0;//对合比
			double dzhongjianprice=0;//中间价

            int GljTypeCol = TheGrid.ColFixed + PrjAppendrationDetailCols.ColGljType;
            int UnitCol = TheGrid.ColFixed + PrjAppendrationDetailCols.ColUnit;
            int PriceCol = TheGrid.ColFixed + PrjAppendrationDetailCols.ColPrice;
            int AmountCol = TheGrid.ColFixed + PrjAppendrationDetailCols.ColAmount;
            int Detailcol = TheGrid.ColFixed + PrjAppendrationDetailCols.ColDetailCode;

			double MechinePratePrice=0;
			double CaiLiaoPratePrice=0;
			double TotoalPrice;
			for(int i=TheGrid.Rows.Fixed;i<TheGrid.Rows.Count;i++)
			{
				string strUnitCol=TheGrid[i,UnitCol].ToString().Trim();
                int _GljType = CommonCSharp.Function.ToInt(TheGrid[i, GljTypeCol], 1);

				 TotoalPrice = CommonCSharp.Function.Multi(TheGrid[i, PriceCol], TheGrid[i, AmountCol]);
                // Machine rows with unit "%" are rates, so their amount is added to the machine
                // percent bucket rather than to the machine cost.
                if (_GljType == ZalbeRex.Static.FetchFeeType.Machine)
                { if (strUnitCol.Equals("%")) MechinePratePrice = MechinePratePrice + CommonCSharp.Function.ToDouble(TheGrid[i, AmountCol], 0); else dMechineprice = dMechineprice + TotoalPrice; }
				else if (_GljType == ZalbeRex.Static.FetchFeeType.SemiPrice) dzhongjianprice=dzhongjianprice+TotoalPrice;
                else if (_GljType == ZalbeRex.Static.FetchFeeType.Manual) { dRenGongprice = dRenGongprice+TotoalPrice; }
				else 
				{
					// Among the remaining types, detail codes starting with CHNT go to the 配合比
					// bucket; the rest are material, either by rate or by cost.
					string strType=TheGrid[i,Detailcol].ToString().Trim();
					if(strType.StartsWith("CHNT")) dDuiheprice=dDuiheprice+TotoalPrice;
					else 
                        if (strUnitCol.Equals("%")) CaiLiaoPratePrice = CaiLiaoPratePrice + CommonCSharp.Function.ToDouble(TheGrid[i, AmountCol], 0);
					else dCaiLiaoprice = dCaiLiaoprice + TotoalPrice;//材料费					
				}
			}

			// Every bucket is rounded to 2 decimals before the text is built, so the memo shows
			// the rounded totals.
			dRenGongprice=Math.Round(dRenGongprice,2);
			dCaiLiaoprice=Math.Round(dCaiLiaoprice,2);
			dMechineprice=Math.Round(dMechineprice,2);
			dDuiheprice=Math.Round(dDuiheprice,2);
			dzhongjianprice=Math.Round(dzhongjianprice,2);
			MechinePratePrice=Math.Round(MechinePratePrice,2);
			CaiLiaoPratePrice=Math.Round(CaiLiaoPratePrice,2);


			
			string Memo="";
			// A part is added only when its magnitude exceeds 0.0001, so an empty grid gives an
			// empty memo. Parts always appear in this order.
			if(Math.Abs(dRenGongprice)>0.0001) Memo="人工："+dRenGongprice.ToString()+"  " ;
			if(Math.Abs(dCaiLiaoprice)>0.0001) Memo=Memo+"材料："+dCaiLiaoprice.ToString()+" ";
			if(Math.Abs(CaiLiaoPratePrice)>0.0001) Memo=Memo+"材料(%)："+CaiLiaoPratePrice.ToString()+" ";
			if(Math.Abs(dMechineprice)>0.0001)Memo=Memo+"机械："+dMechineprice.ToString()+" ";
			if(Math.Abs(MechinePratePrice)>0.0001)Memo=Memo+"机械(%)："+MechinePratePrice.ToString()+" ";
			if(Math.Abs(dDuiheprice)>0.0001)Memo=Memo+"配合比："+dDuiheprice.ToString()+"  ";
			if(Math.Abs(dzhongjianprice)>0.0001)Memo=Memo+"中间单价："+dzhongjianprice.ToString()+" ";				
			return Memo;
		}

		/// <summary>
		/// Opens the shared selector on all material pages for the master row's code and returns
		/// its selected table, or null on cancel. batchAdd is set so the caller adds the rows in
		/// one batch.
		/// </summary>
		public override DataTable OnAfterAddButtonClicked(BaseGrid grid, ref bool batchAdd, ref string GljCode)
		{
			batchAdd = true;
			GljCode = grid.ParentGrid[grid.ParentGrid.Row,grid.ParentGrid.ColFixed+PrjAppendrationCols.ColAppendRationCode].ToString(); 

			ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail sel = ZalbeRex.Dialog.DlgInsertDetail.DlgInsertDetail.TheDialog;
			sel.PageVisible = ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Manual|
			ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Meterial|
			ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Assort|
			ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Semi|
			ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Other|
			ZalbeRex.Dialog.DlgInsertDetail.ShowPageFlag.Machine; //显示的Page

			sel.Name="补充定额";//表达意思

			ZalbeRex.Dialog.DlgInsertDetail.StructForSelect ssel=new ZalbeRex.Dialog.DlgInsertDetail.StructForSelect();
			// The master row's code is passed in, together with the detail table and its code
			// column, so the dialog can look up the lines already under this code.
			ssel.gljCode=GljCode;
			ssel.selfTableGlJcode="appendrationcode";
			ssel.ISZero=ZalbeRex.Dialog.DlgInsertDetail.ZeroFlag.DontShowZero;
			ssel.ISLike=ZalbeRex.Dialog.DlgInsertDetail.LikeFlag.NotLike;
			ssel.TableName="AppendRationDetail";
			ssel.SelectType=1;//options of selection
			ssel.TableColGlj="DetailCode";
			ssel.SelWhere=null;
			sel.SelectFlag =ssel;
			sel.TheModule = TheModule;

			sel.ShowDialog();
			if(sel.DialogResult==DialogResult.OK)
			{
				return sel.TheSelectedTable;
			}			
			else
				return null;
		}


        /// <summary>
        /// Copies one row with the named columns (parentGljCode, 代号, 名称, 单位, 预算单价, 数量, GljType)
        /// into the grid row at the PrjAppendrationDetailCols positions. A missing column goes to
        /// the exception handler and stops the copy.
        /// </summary>
        public override void MapCustRow2C1Row(ref C1.Win.C1FlexGrid.Row gridRow, int colFixed, DataRow _row)
        {
            try
            {
                gridRow[colFixed + PrjAppendrationDetailCols.ColAppendRationCode] = _row["parentGljCode"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColDetailCode] = _row["代号"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColName] = _row["名称"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColUnit] = _row["单位"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColPrice] = _row["预算单价"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColAmount] = _row["数量"];
                gridRow[colFixed + PrjAppendrationDetailCols.ColGljType] = _row["GljType"];

            }
            catch (Exception ex)
            {
                ExceptionFinction.HandleOtherExption(ex);
            }
        }
		public override void OnBeforeShowGrid (BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
			// The type column shows a drop-down drawn from the material mask dictionary.
			grid.Cols[grid.ColFixed+PrjAppendrationDetailCols.ColGljType].DataMap = ZalbeRex.Static.FetchFeeType.GljTypeMaterialMaskDic;
            grid.Cols[grid.Cols.Fixed + PrjAppendrationDetailCols.ColGljType].TextAlign = TextAlignEnum.LeftCenter;
		}

		public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
		{
			base.OnDrawOwnerCell (grid, e);
			if(!grid.IsSelectionValid()) return;
			if(e.Col == grid.ColFixed + PrjAppendrationDetailCols.ColGljType)
			{				
				try
				{
					// The cell text is looked up in GljTypeMaskDic. A value with no entry throws,
					// and the catch then leaves the default text.
					e.Text = ZalbeRex.Static.FetchFeeType.GljTypeMaskDic[grid[e.Row,e.Col]].ToString();
				}
				catch(Exception ){}
			}
		}

		public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
		{
			base.OnBeforeEdit (grid, e);
			// Only amount, unit and type can be edited; every other column is refused.
			if(e.Col != grid.ColFixed + PrjAppendrationDetailCols.ColAmount
				&& e.Col!=grid.ColFixed + PrjAppendrationDetailCols.ColUnit
				&& e.Col != grid.ColFixed + PrjAppendrationDetailCols.ColGljType
				)e.Cancel = true;
			// The type itself can change only when it currently holds one of the three material
			// kinds, so machine, manual and intermediate-price lines keep their type.
			if(e.Col==grid.ColFixed + PrjAppendrationDetailCols.ColGljType&& 
				!grid[e.Row,e.Col].Equals(ZalbeRex.Static.FetchFeeType.Material)&&
				!grid[e.Row,e.Col].Equals(ZalbeRex.Static.FetchFeeType.NotFeeMaterial)&&
				!grid[ e.Row,e.Col].Equals(ZalbeRex.Static.FetchFeeType.OtherConstantFees)) e.Cancel=true;
				

		}
	}
}
