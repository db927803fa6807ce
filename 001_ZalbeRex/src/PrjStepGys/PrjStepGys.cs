/*
 * Handles the cost-list grid's row operations and reads and writes per-list totals.
 * `BasePrjStepGys` works on the active row or the selection of `TheGrid`: it can set a leaf row's
 * calculation base from a dialog, create `ProjPrice` records for unpriced leaf rows, copy selected
 * rows into a `DataSet`, and paste or import rows through `UpdateData`. Tree codes are strings
 * built from 4-digit segments, one per level. Pasting as siblings first renumbers the later
 * siblings in the grid and in `projtable`, then gives the pasted rows consecutive codes. `StepFee`
 * reads `SortTotal` and `SortFixtureTotal` for a `SortID` from `ProjTableSort` and can write them
 * back.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using VbLibrary.DataLayer;
using ZalbeRex.Static;
using C1.Win.C1FlexGrid;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;


namespace ZalbeRex.PrjStepGys
{
	/// <summary>
	/// 此类是所有清单的基类，实现单价组成变动功能，绝大多数清单均应从此类继承
	/// </summary>
	public partial class BasePrjStepGys : PrjDataAccess 
	{
		/// <summary>
		/// 设置其为办公室和生活福利设施投资
		/// </summary>
		private void  setComputeHouseFee(int type)
		{
            // The guards run in this order before any prompt: tax or price-difference rows, sum
            // rows, rows with children and the first data row are all refused silently.
            if (this.istaxrow()) return;
            if (Issum(TheGrid.Rows[TheGrid.Row])) return;
            if (!IshaveNoSon(TheGrid.Rows[TheGrid.Row])) return;

            if (TheGrid.Row == this.TheGrid.Rows.Fixed )
				return ;
			
			string name = "";
			// If the name cell is null, `ToString` throws; the exception is ignored and the prompt
			// shows an empty name.
			try
			{
				name = TheGrid[TheGrid.Row,TheGrid.ColFixed + PrjStepGysCols.colName].ToString() + "";
			}
			catch(Exception ex)
			{
				ex.ToString();
			}
			DialogResult dlg = MessageBox.Show("是否需要设置【" + name + "】为“办公及生活营地投资”？","询问",MessageBoxButtons.YesNo,MessageBoxIcon.Question);
			if(dlg==DialogResult.No )
				return ;

            // The dialog class depends on the project's `RationSortID`. Both branches pass the
            // same `type`, edit permission and module, and write a non-empty `_formula` into the
            // calculation-base cell.
            if (this.TheItemForm.m_PrjModule.m_PrjProperty.RationSortID == 200)
            {
                ZalbeRex.Dialog.DlgOfficeAndHouse2013.DlgOfficeAndHouse2013 TheDlg = new ZalbeRex.Dialog.DlgOfficeAndHouse2013.DlgOfficeAndHouse2013(type);
                TheDlg.isCando = this.TheItemForm.ActivePage.CanDo;
                TheDlg.TheModule = this.TheModule;
                TheDlg.ShowDialog();

                // An empty `_formula` leaves the row's calculation base unchanged.
                if (TheDlg._formula.Equals(""))
                    return;

                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colCalBase, true] = TheDlg._formula;
            }
            else
            {
                ZalbeRex.Dialog.DlgOfficeAndHouse.DlgOfficeAndHouse TheDlg = new ZalbeRex.Dialog.DlgOfficeAndHouse.DlgOfficeAndHouse(type);
                TheDlg.isCando = this.TheItemForm.ActivePage.CanDo;
                TheDlg.TheModule = this.TheModule;
                TheDlg.ShowDialog();

                if (TheDlg._formula.Equals(""))
                    return;

                TheGrid[TheGrid.Row, TheGrid.ColFixed + PrjStepGysCols.colCalBase, true] = TheDlg._formula;
            }
		}

		/// <summary>
		/// Gives each eligible leaf row its own new price record. `SmallOrder` starts one past the
		/// table's current maximum, or at 0 when the table is empty, and rises per insert: with a
		/// maximum of 7 the new prices get 8, 9 and so on.
		/// </summary>
		public void setPriceCreateBatch(int PriceSort)
		{
			int SmallOrder=0;
			string cmdText="select isnull(Max(Smallorder)+1,0) from dbo.ProjPrice ";
			SmallOrder=(int)TheModule.ExecuteScalar(CommandType.Text,cmdText);

			// Starts at `Fixed+1`, so the first data row is never given a price. A row qualifies
			// only if its amount is above 0, its `PriceID` is -1 or less, its unit is not "%" and
			// it is not a drive-fee row.
			for(int i=TheGrid.Rows.Fixed+1;i<=TheGrid.Rows.Count-1;i++)
			{
                if (istaxrow(i))
                { continue; }
                if (Issum(TheGrid.Rows[i]))
                { continue; }
                if (!IshaveNoSon(TheGrid.Rows[i]))
                { continue; } 


				string Name=TheGrid[i,TheGrid.ColFixed + PrjStepGysCols.colName].ToString()+"";
				// The amount cell must hold a boxed decimal and the `PriceID` cell a boxed int;
				// anything else throws and ends the loop for the remaining rows.
				decimal Amount=(decimal)TheGrid[i,TheGrid.ColFixed + PrjStepGysCols.colAmount];
				if(Amount <= 0)
				{continue;}
				int PriceID=(int)TheGrid[i,TheGrid.ColFixed + PrjStepGysCols.colPriceID];
				if(PriceID >-1)
				{continue;}
				string Unit=(string)TheGrid[i,TheGrid.ColFixed + PrjStepGysCols.colUnit];
				if( Unit =="%")
				{continue;}

                if (this.IsDriveFee(TheGrid.Rows[i]))
                { continue; } 

                
				// The same code is stored in the new database row and in the grid's price-code
				// cell.
				string code=this.getPriceCode();

				// The insert and the identity select run as one batch, so `ExecuteScalar` returns
				// the new record's ID. That ID becomes the row's `PriceID`, and single quotes in
				// the user name and row name are doubled.
				string cmdTexts=" insert into dbo.ProjPrice (UserName, SmallOrder,   PriceCode, Name, Unit, PriceSort)";
				cmdTexts += "values( '{0}',{1},'{2}','{3}','',{4} ) select cast( @@identity  as int) as ID";
                cmdTexts = string.Format(cmdTexts, (FoundationConnstr.UserName + "").Replace("'", "''"), SmallOrder, code, Name.Replace("'", "''"), PriceSort);
                int obj=(int)TheModule.ExecuteScalar(CommandType.Text,cmdTexts);
				TheGrid[i,TheGrid.ColFixed + PrjStepGysCols.colPriceCode,true]=code;
				TheGrid[i,TheGrid.ColFixed + PrjStepGysCols.colPriceID,true]=obj;

				SmallOrder++;
			}
		}

		/// <summary>
		/// Only the listed columns are copied into a row of the cloned schema; other columns keep
		/// their defaults. If the selection holds no rows, `copyToData` keeps what `base.CopyTo`
		/// left in it.
		/// </summary>
		public override void CopyTo(ref object copyToData)
		{
			base.CopyTo(ref copyToData);
			DataSet ds=new DataSet();
			DataTable dt=TheDataTable.Clone();
			ArrayList alrGrid=new ArrayList();
			
			int Fixed = TheGrid.ColFixed;
			// Grid cells are read at `ColFixed` plus the column index, while the `DataRow` uses
			// the bare index.
			for(int i=TheGrid.Selection.TopRow; i<= TheGrid.Selection.BottomRow;i++)
			{
				DataRow dataRow = dt.NewRow();
				dataRow[PrjStepGysCols.colSortID] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colSortID];					
				dataRow[PrjStepGysCols.colName] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colName];
				dataRow[PrjStepGysCols.colTreeCode] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colTreeCode];					
				dataRow[PrjStepGysCols.colUnit] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colUnit];					
				dataRow[PrjStepGysCols.colCode] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colCode];					
				dataRow[PrjStepGysCols.colAmount] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colAmount];					
				dataRow[PrjStepGysCols.colCalBase] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colCalBase];
				dataRow[PrjStepGysCols.colPrice] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colPrice];
				dataRow[PrjStepGysCols.colPriceID] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colPriceID];	
				dataRow[PrjStepGysCols.colPriceCode] = TheGrid.Rows[i][Fixed + PrjStepGysCols.colPriceCode];	

				dt.Rows.Add(dataRow);
			}
			
			if(dt.Rows.Count <= 0)
				return;
			ds.Tables.Add(dt);
			copyToData = ds;
		}

		#region class localError
		/// <summary>
		/// 用于基类的错误类型定义
		/// </summary>
		private class localError
		{
			public static readonly int OK = 0;
			public static readonly int RefSefl = 1;
			public static readonly int NotFindTreeID = 2;
		}
		#endregion
		/// <summary>
		/// Pastes the rows of `dt.Tables[0]` either as children of the active row or as siblings
		/// right after it, as chosen in the dialog. Nothing is written if the dialog is cancelled
		/// or a guard refuses the paste.
		/// </summary>
		public override void PasteFrom(DataSet dt)
		{
			base.PasteFrom (dt);
			if(!TheGrid.IsSelectionValid())
				return ;
			
			int nActiveRow = TheGrid.Row;
			string parentTreeCode = TheGrid[nActiveRow,TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString();
			string treeCode = "";
			// Every pasted row takes this `SortID`. A cell that is not an integer throws
			// `FormatException` before the dialog opens.
			int sortID = int.Parse(TheGrid[nActiveRow,TheGrid.ColFixed + PrjStepGysCols.colSortID].ToString()) ;
			int iOrderChild = 1;
			int orderBroch = 1;
			ZalbeRex.Dialog.DlgChildOrBrother.dlgBrotherOrChild dlg = new ZalbeRex.Dialog.DlgChildOrBrother.dlgBrotherOrChild(false);
			dlg.ShowDialog();
			if (!dlg.isSelect)
				return ;
			
			if(dlg.isChild)
			{
                // Child pasting is refused for priced, drive-fee, sum and tax rows; each shows a
                // warning and returns before any change.
                if (IshaveSelectprice_HXJ(TheGrid.Rows[nActiveRow]))
                {
                    MessageBox.Show("套价节点不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (this.IsDriveFee(TheGrid.Rows[nActiveRow]))
                {
                    MessageBox.Show("运杂费行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (Issum(TheGrid.Rows[nActiveRow]))
                {
                    MessageBox.Show("合计行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (this.istaxrow() )
                {
                    MessageBox.Show("价差、税金行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
				treeCode = parentTreeCode;
				// If the last child's code is 000100020003, pasted children start at segment 0004;
				// with no children they start at 0001.
				Node child = TheGrid.Rows[nActiveRow].Node.GetNode(NodeTypeEnum.LastChild);
				if(child != null)
				{
					string childCode = child.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString();
					iOrderChild =Convert.ToInt32(childCode.Substring(childCode.Length - 4, 4))+1;
				}			
			}
			if(dlg.isBrother)
			{
                // A 4-character code is a top-level row, and sibling pasting there returns without
                // a message.
                if (parentTreeCode.Length == 4) return;
                if (this.istaxrow() )
                {
                    MessageBox.Show("价差、税金行不能同级插入！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
				// For an active code of 000100020003, the parent prefix becomes 00010002 and the
				// first pasted segment becomes 0004.
				treeCode = parentTreeCode.Substring(0, parentTreeCode.Length - 4);
				orderBroch = Convert.ToInt32(parentTreeCode.Substring(parentTreeCode.Length-4, 4)) + 1;
				Node  nextNode = TheGrid.Rows[nActiveRow].Node.GetNode(NodeTypeEnum.LastSibling);
				Node row_Node = TheGrid.Rows[nActiveRow].Node;
				int  parentTreeID = (int)row_Node.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeID];
				int nTreeChild = 1;
				if(nextNode != null)
				{
					string siblingCode = nextNode.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString();
					nTreeChild = Convert.ToInt32(siblingCode.Substring(siblingCode.Length - 4, 4));
				}
				// The later siblings must be moved up by the number of pasted rows so their codes
				// do not collide. This count starts at the last sibling's segment plus that number.
				nTreeChild += dt.Tables[0].Rows.Count;
				int treeid2 = parentTreeID;

                // The active row's `SortID` limits the SQL renaming to this list.
                int tempSortID = (int)TheGrid[row_Node.Row.Index,TheGrid.ColFixed + PrjStepGysCols.colSortID]; ;
				// Example: siblings 0003 (active), 0004 and 0005 with 2 pasted rows. `nTreeChild`
				// is 7, so 0005 becomes 0007 and 0004 becomes 0006, then the loop stops at the
				// active row's `TreeID`. The pasted rows then take 0004 and 0005.
				while(true)
				{
					int nodeTreeID = (int)(nextNode.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeID]);
					if(nodeTreeID == treeid2)
					{
						break;
					}
					// The "#0000" format pads the segment to four digits.
					string newTreeCode = treeCode + nTreeChild.ToString("#0000");
					string prevTreeCode = (string)(TheGrid[nextNode.Row.Index, TheGrid.ColFixed + PrjStepGysCols.colTreeCode]);
					TheGrid[nextNode.Row.Index, TheGrid.ColFixed + PrjStepGysCols.colTreeCode, true] = newTreeCode;
					// Rewrites the prefix of every code in this `SortID` that starts with the old
					// code, so descendants move with their node. Old and new codes have the same
					// length. Walking from the last sibling backwards means a new code never
					// matches a sibling that has not moved yet.
					string updateSQL = "update projtable set treecode ='{0}'+right(treecode,len(treecode)-len('{0}'))  where sortid ={1} and left(treecode,len('{2}'))= '{2}'"; 
					updateSQL = string.Format(updateSQL, (newTreeCode + "").Replace("'", "''"), tempSortID, (prevTreeCode + "").Replace("'", "''"));

					TheModule.ExecuteNonQuery(CommandType.Text, updateSQL);
					nTreeChild--;
					nextNode = nextNode.GetNode(NodeTypeEnum.PreviousSibling);
				}
			}
			
			// Rows with 4-character codes are skipped. Each other row gets the next code under the
			// chosen parent and the active row's `SortID`, is saved as added through `UpdateData`,
			// and is then marked unchanged.
			foreach(DataRow dataRow in dt.Tables[0].Rows)
			{
				string cat = dataRow[PrjStepGysCols.colTreeCode].ToString();
				if (cat.Length == 4)
				{

				}
				else
				{
					string TreeCode="";
					if(dlg.isBrother)
						TreeCode = treeCode + orderBroch.ToString("#0000");
					if(dlg.isChild)
						TreeCode = treeCode + iOrderChild.ToString("#0000");	
					// Both counters advance together; only the one for the chosen mode is used.
					orderBroch++;iOrderChild++;
					dataRow[PrjStepGysCols.colTreeCode] = TreeCode;
					dataRow[PrjStepGysCols.colSortID] = sortID;
                    // Without "with price", the price, drive-fee and assort links are cleared. A
                    // row that was linked to a price also gets a price of 0, while an unlinked row
                    // keeps its price. Without "amount", the amount is set to 0 and the
                    // calculation base is emptied.
                    if (!dlg.CkbWithPrice.Checked)
                    {
                        dataRow[PrjStepGysCols.colDriveFeeID] = -1;
                        dataRow[PrjStepGysCols.colAssortcode] = "";
                        dataRow[PrjStepGysCols.colPriceCode] = "";
                        if ( (int)dataRow[PrjStepGysCols.colPriceID]!=-1)  dataRow[PrjStepGysCols.colPrice] = 0;
                        dataRow[PrjStepGysCols.colPriceID] = -1;
                    }
                    if (!dlg.ckbAmount.Checked)
                    {
                        dataRow[PrjStepGysCols.colAmount] = 0;
                        dataRow[PrjStepGysCols.colCalBase] = "";
                    }
					UpdateData(true, dataRow, DataRowState.Added);
					dataRow.AcceptChanges();
				}
			}
		}
        /// <summary>
        /// Runs when the drop-down closes; a null `grid` means nothing was picked. The picked "数量"
        /// value fills both the amount and the calculation base, and "编号" fills the assort code.
        /// </summary>
        private void DoWhenClosed(object par, ZalbeRex.FlexMultiColumnDropDown.MultiColumnDropDown win)
        {
            BaseGrid g = (BaseGrid)par;
            if (win.grid == null)
                return;
            g[g.Row, g.ColFixed + PrjStepGysCols.colAmount, true] = win.grid["数量"];
            g[g.Row, g.ColFixed + PrjStepGysCols.colCalBase, true] = win.grid["数量"];

            g[g.Row, g.ColFixed + PrjStepGysCols.colAssortcode,true]=win.grid["编号"];
        }
		/// <summary>
		/// 从文件中导入
		/// </summary>
		/// <param name="RationSort">导入的定额类型</param>
		/// <param name="VerInfo">导入文件的版本信息</param>
		/// <param name="dt">导入文件的数据</param>
		/// <returns>是否导入成功</returns>
		public override bool ImportFile(int RationSort, int VerInfo, DataSet dt, int ImportOption)
		{
            // Import is refused only when there is more than one data row. The dialog's child or
            // sibling choice is not used, so rows keep their imported tree codes and `SortID`.
            if (TheGrid.Rows.Count - TheGrid.Rows.Fixed > 1)
            {
                MessageBox.Show("已经存在分部概算数据，请删除后导入！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            ZalbeRex.Dialog.DlgChildOrBrother.dlgBrotherOrChild dlg = new ZalbeRex.Dialog.DlgChildOrBrother.dlgBrotherOrChild(true);
            dlg.ShowDialog();
            if (!dlg.isSelect)
                return false;
			foreach(DataRow dataRow in dt.Tables[0].Rows)
			{
				string cat = dataRow[PrjStepGysCols.colTreeCode].ToString();
				if (cat.Length == 4)
				{

				}
				else
				{
                    if (!dlg.CkbWithPrice.Checked)
                    {
                        dataRow[PrjStepGysCols.colDriveFeeID] = -1;
                        dataRow[PrjStepGysCols.colAssortcode] = "";
                        dataRow[PrjStepGysCols.colPriceCode] = "";
                        if ((int)dataRow[PrjStepGysCols.colPriceID] != -1) dataRow[PrjStepGysCols.colPrice] = 0;
                        dataRow[PrjStepGysCols.colPriceID] = -1;
                    }
                    if (!dlg.ckbAmount.Checked)
                    {
                        dataRow[PrjStepGysCols.colAmount] = 0;
                        dataRow[PrjStepGysCols.colCalBase] = "";
                    }
					UpdateData(true, dataRow, DataRowState.Added);
					dataRow.AcceptChanges();
				}
			}
			return true;
		}
        /// <summary>
        /// The sort number comes from comparing references against the module's step lists; any
        /// other list uses 1. `GS_StepGys_Select` runs in `exportDb` when it is non-blank,
        /// otherwise in the connection's current database.
        /// </summary>
        public override DataSet ExportFile(string exportDb)
		{
			string dbName = TheModule.Connection.Database;
            int ISort = 1;
            if (this == TheModule.m_PrjStepFundation) ISort = 1;
            else if (this == TheModule.m_PrjStepMachineFix) ISort = 2;
            else if (this == TheModule.m_PrjStepProtectEng) ISort = 6;
            else if (this == TheModule.m_PrjStepTempFee) ISort = 4;
            else if (this == TheModule.m_PrjStepOtherFee) ISort = 5;
            else if (this == TheModule.m_PrjStepStellFix) ISort = 3;
            try
			{
                string strSQL = " {0}..GS_StepGys_Select {1}";
                string itemdb="";
                if(exportDb!=null && exportDb.Trim().Length>0)itemdb=exportDb;
                else itemdb=TheModule.Connection.Database;
                strSQL = string.Format(strSQL, itemdb, ISort);
				DataSet ds = TheModule.ExecuteDataset(CommandType.Text, strSQL);
				return ds;
			}
			finally
			{
				
			}
		}

        #region "查询某个单价下用到本单价的分部工程"

        /// <summary>
        /// 查询某个单价下用到在分部工程
        /// </summary>
        /// <param name="PriceID">单价ID</param>
        /// <returns>分部工程集合</returns>
        public DataTable GetListInPrice(Object PriceID)
        {
            // The text of `PriceID` goes straight into the where clause. The aliases become the
            // column names of the returned table.
            string strSQL = string.Format("select sortid, TreeId, Code as 编号, Name as 名称, Unit as 单位, Amount as 数量, Memo as 备注 from dbo.projtable where priceid=" + PriceID.ToString());
            return this.TheModule.ExecuteDataset(CommandType.Text, strSQL).Tables[0];
        }
        #endregion
        #region "查询某个定额下用到在分部工程"

        /// <summary>
        /// 查询某个定额下用到在分部工程
        /// </summary>
        /// <param name="code">定额编号</param>
        /// <returns>分部工程集合</returns>
        public DataTable GetListInGlj(Object code)
        {
            // Finds rows whose price uses a ration that has a detail with the given `gljcode`;
            // single quotes in the code are doubled.
            string strSQL = string.Format("select sortid, TreeId, Code as 编号, Name as 名称, Unit as 单位, Amount as 数量, Memo as 备注 from dbo.projtable where priceid in (select distinct(priceid) from projpriceandration where rationid in (select distinct(rationid) from projrationdetail where gljcode='{0}' )) ",code.ToString().Replace("'", "''"));
            return this.TheModule.ExecuteDataset(CommandType.Text, strSQL).Tables[0];
        }
        #endregion
	}
}

/// <summary>
/// Holds the setup and fixture totals of one list, stored in `ProjTableSort` under `SortID`.
/// </summary>
public class StepFee
{
	private ZalbeRex.PrjModule TheModule;
    public double FoundationSetupFee
    { get { return  SetupFee; } }
    public double SetupFee = 0d;
	public double SbFee = 0d;
    public double DriveFee = 0d;
	public int SortID = -1;
	private double PriceBase = 1.0;
    public StepFee(ZalbeRex.PrjModule _module, int _SortID, double PriceBase)
    {
        this.SortID = _SortID;
        this.TheModule = _module;
    }

    /// <summary>
    /// Writes `SetupFee` to `SortTotal` and `SbFee` to `SortFixtureTotal` for this `SortID`.
    /// </summary>
    public void Save()
    {
        string strSQL = "UPDATE ProjTableSort SET SortTotal = {0}, SortFixtureTotal = {1} WHERE (SortID = {2})";
        strSQL = string.Format(strSQL, this.SetupFee, this.SbFee, this.SortID);
        TheModule.ExecuteNonQuery(CommandType.Text, strSQL);
    }

    /// <summary>
    /// Reads the first matching row, so a missing row throws on `Rows[0]`, and a null total fails
    /// in `double.Parse`. Both values are scaled by this instance's `PriceBase`.
    /// </summary>
    private StepFee getStepFee(int SortID)
	{
		string strSQL = "SELECT top 1 SortTotal, SortFixtureTotal FROM ProjTableSort WHERE (SortID = {0})";
        strSQL = string.Format(strSQL, SortID);
        
        DataSet ds = TheModule.ExecuteDataset(CommandType.Text, strSQL);
        StepFee stepFee = new StepFee(TheModule, SortID, this.PriceBase);
        stepFee.SbFee = double.Parse(ds.Tables[0].Rows[0]["SortFixtureTotal"].ToString()) * PriceBase;
        stepFee.SetupFee = double.Parse(ds.Tables[0].Rows[0]["SortTotal"].ToString()) * PriceBase;
        return stepFee;
    }

    /// <summary>
    /// Each of these properties queries the database again on every read.
    /// </summary>
    public StepFee StepFoundationFee
    { get { return getStepFee(EngineeListType.Foundation); } }
    public StepFee StepMachineFixFee
    { get { return getStepFee(EngineeListType.MachineFix); } }
	
	public StepFee StepSteelFixFee
	{ get { return getStepFee(EngineeListType.SteelFix); } }
	public StepFee StepTempFixFee
	{ get { return getStepFee(EngineeListType.TempFee); } }
	
	public StepFee StepOtherFee
	{ get { return getStepFee(EngineeListType.OtherFee); } }
}
