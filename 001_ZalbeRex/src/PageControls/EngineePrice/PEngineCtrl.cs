/*
 * Shows three linked grids: a price list, the ration rows of the selected price, and the resource
 * details of the selected ration, plus a construction-method text box tied to the selected price
 * row. LoadInitial must run first: it binds each grid to its data object (Price, Ration,
 * RationDetail), builds the toolbars and context menus, and routes their command clicks to
 * handlers on those objects. DataFromSource2UI then loads the price grid for EngineeType and
 * chains ParentGrid links from price to ration to detail. The refresh and recalculation paths
 * reload the grids, restore row positions and colour price cells whose IDs appear in
 * stored-procedure results.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Command;
using C1.Win.C1FlexGrid;
using ZalbeRex.EngineePrice;
using ZalbeRex.Enum;
using ZalbeRex.Static;
using ZalbeRex.Function;

namespace ZalbeRex.PageControls.EngineePrice
{
	/// <summary>
	/// 施工预算工料机价格控件类；
	/// </summary>
	public partial class PEngineCtrl : PageControlBase
	{
		/// <summary>
		/// Used as the first load parameter, in every grid name, as the price grid's UserData and
		/// in the recalculation SQL; it stays -1 unless the caller sets it.
		/// </summary>
		public int		EngineeType				= -1;
		/// <summary>
		/// Price, Ration and RationDetail must be set before LoadInitial, because their methods
		/// become event handlers there and they are passed to InitialBaseGrid.
		/// </summary>
		public PrjPrice				Price				= null;

		public PrjPriceRation		Ration				= null;
		public PrjRationDetail		RationDetail		= null;
		/// <summary>
		/// Its RefreshDataForSelected and RefreshSubprice are called from the refresh path and from
		/// ration-grid edits.
		/// </summary>
		PAddRationCtrl				addRation			= new PAddRationCtrl();	

		public PEngineCtrl()
		{
			InitializeComponent();
            this.vEditBoxPriceCode = new VbLibrary.VEditBox();
		}

		#region 工程重载函数；
		//初始化系统控件；
		protected override void LoadInitial()
		{
			base.LoadInitial();
			
			Cursor.Current = Cursors.WaitCursor;
			//m_GridPrice--//
			pnlAddRation.Visible	= false;
			splitter3.Visible		= false;

			// The grid's PrjDataAccess is read back later for the user name and for the replace
			// handler.
			m_GridPrice.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, Price);
			

			m_PageName				= EnumPageName.EngineePrice;
			// An enum concatenated with a string yields its member name, so EngineeType 2 gives
			// "EngineePrice_EngineePrice2", which keeps one stored layout per type.
			m_GridPrice.GridName	= m_PageName + "_EngineePrice" + EngineeType;
			m_GridPrice.UIElement	= new UI.UIElement(m_ItemForm.c1CmdHolderItem);
			m_GridPrice.UserData	= EngineeType;
			ZalbeRex.EngineePrice.Message	m	= new ZalbeRex.EngineePrice.Message(labelMessage);
			// The Message wraps labelMessage and is handed to grid users through UserData2.
			m_GridPrice.UserData2	= m;
			#region 创建主菜单
			string toolstr = "添加|删除|单价分析|未分类";
			// CustmerToolBar builds buttons from the pipe-separated names. The captions of
			// COMM_ADD and COMM_UNSort are overridden only after the toolbar exists.
			C1ToolBar toolBar1		= m_GridPrice.UIElement.CustmerToolBar(toolstr);
			m_GridPrice.UIElement.COMM_ADD.Text					= "新建单价";
			m_GridPrice.UIElement.COMM_ADD.ToolTipText			= "新建单价";
			m_GridPrice.UIElement.COMM_UNSort.Text				= "排序";
			m_GridPrice.UIElement.COMM_UNSort.ToolTipText		= "统一排序处理";

			pnlMenu.Controls.Add(toolBar1);
			#endregion
			// UserData4 has a different meaning on each grid: this checkbox here, TextSghf on the
			// ration grid and the coefficient command on the detail grid.
			m_GridPrice.UserData4	= ckbShowUsed;
			#region  创建右键菜单；
			toolstr = "复制|粘贴|查看|导入|导出|单价分析";
			C1ToolBar popMenu		= m_GridPrice.UIElement.CustmerToolBar(toolstr);
			m_GridPrice.UIElement.COMM_GOTODETAIL.Text			= "查看引用";
			m_GridPrice.UIElement.COMM_GOTODETAIL.ToolTipText	= "查看工料机引用";

			// The toolbar object itself serves as the grid's right-click menu.
			m_GridPrice.GridContextMenu = popMenu;
			#endregion

			#region 创建上下移动工具栏
			// The lookup by caption depends on a toolbar string above having created the "单价分析"
			// command. Its Click is routed to Price further down.
			C1Command AnalyseCommand = (C1Command)m_GridPrice.UIElement.CommandsTable["单价分析"];
			toolstr = "复制|粘贴|导入|导出";
			C1ToolBar toolBar2 = m_GridPrice.UIElement.CustmerToolBar(toolstr);
			// The move-up and move-down commands are added as image-only links to toolBar2, which
			// sits in pnlUpDown under the main menu.
			C1CommandLink comLink = new C1CommandLink(m_GridPrice.UIElement.COMM_TREE_MOVEUP);
			comLink.ButtonLook = ButtonLookFlags.Image;
			m_GridPrice.UIElement.COMM_TREE_MOVEUP.Click += new ClickEventHandler(Price.COMM_TREE_MOVEUP_Click);
			// The sort command's caption was changed above, and its click is wired here to Price.
			m_GridPrice.UIElement.COMM_UNSort.Click += new ClickEventHandler(Price.COMM_UNSort_Click);
			toolBar2.CommandLinks.Add(comLink);
			comLink = new C1CommandLink(m_GridPrice.UIElement.COMM_TREE_MOVEDOWN);
			comLink.ButtonLook = ButtonLookFlags.Image;
			m_GridPrice.UIElement.COMM_TREE_MOVEDOWN.Click += new ClickEventHandler(Price.COMM_TREE_MOVEDOWN_Click);
			toolBar2.CommandLinks.Add(comLink);
			pnlUpDown.Controls.Add(toolBar2);
			AnalyseCommand.Click += new ClickEventHandler(Price.AnalyseCommand_Click);
			#endregion

			// The checkbox is handled by Price, while the text box is handled locally so that its
			// text is written into the price row.
			ckbShowUsed.CheckedChanged		+= new EventHandler(Price.ckbShowUsed_CheckedChanged);
			TextSghf.TextChanged			+= new EventHandler(TextSghf_TextChanged);

			m_GridPrice.SelChange				+= new EventHandler(m_GridPrice_SelChange);
			m_GridPrice.AfterEdit				+= new RowColEventHandler(m_GridPrice_AfterEdit);
		
			//m_GridPriceRation//
			m_GridPriceRation.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, Ration);
			
			m_GridPriceRation.GridName			= m_PageName + "_Rarion" + EngineeType;
			m_GridPriceRation.UIElement			= new UI.UIElement(m_ItemForm.c1CmdHolderItem);
			#region 创建右键菜单
			string sToolstr = "添加|删除|复制|粘贴";
			C1ToolBar pNToolBar		= m_GridPriceRation.UIElement.CustmerToolBar(sToolstr);
			// The ration grid keeps the construction-method box in UserData4.
			m_GridPriceRation.UserData4 = TextSghf;
			pnlRation.Controls.Add(pNToolBar);
			// The same toolbar is both shown in pnlRation and used as the context menu.
			m_GridPriceRation.GridContextMenu = pNToolBar;
			#endregion

			m_GridPriceRation.AfterEdit			+= new RowColEventHandler(m_GridPriceRation_AfterEdit);
			//m_GridRationDetail//
			m_GridRationDetail.InitialBaseGrid(m_ItemForm.m_PrjGridSetting, RationDetail);
		
			m_GridRationDetail.GridName			= m_PageName + "RationDetail" + EngineeType;
			m_GridRationDetail.UIElement		= new UI.UIElement(m_ItemForm.c1CmdHolderItem);
			#region 创建右键菜单
			sToolstr = "添加|删除|替换|查看";
			C1ToolBar theToolBar	= m_GridRationDetail.UIElement.CustmerToolBar(sToolstr);
			m_GridRationDetail.UIElement.COMM_ADD.Text					= "添加人材机";
			m_GridRationDetail.UIElement.COMM_ADD.ToolTipText			= "添加人材机";
			pnlRationDetail.Controls.Add(theToolBar);
			
			// This command is built by hand rather than by CustmerToolBar. It is stored in
			// UserData4 so that other code can reach the coefficient command.
			C1Command updateCommand = new C1Command();//说明：该控件是用来手动修改允许编辑的人材机对应的系数；
			updateCommand.Text="系数";
			C1CommandLink fillMaterial = new C1CommandLink(updateCommand);
			fillMaterial.ButtonLook  = ButtonLookFlags.TextAndImage;
            updateCommand.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Option];
			updateCommand.Click += new ClickEventHandler(RationDetail.xs_Click);
			fillMaterial.Delimiter=true;
			theToolBar.CommandLinks.Add(fillMaterial);
			m_GridRationDetail.GridContextMenu = theToolBar;//在功能中有控制；
			m_GridRationDetail.UserData4= updateCommand;//保存系数对应的命令；
			#endregion

			// It is appended to the same detail toolbar, and its click goes to RationDetail.
			C1Command NoFeeComment = new C1Command();//说明：该控件是用来统计未计价装材费用的；
			NoFeeComment.Text="未计价装材";
			NoFeeComment.ToolTipText = "未计价装材计算";
			C1CommandLink fillMaterial2 = new C1CommandLink(NoFeeComment);
			fillMaterial2.ButtonLook  = ButtonLookFlags.TextAndImage;
            NoFeeComment.Image = UI.UIResource.ImageList.Images[UI.UIResourceIndex.Semi];
			NoFeeComment.Click += new ClickEventHandler(RationDetail.NoFeeMaterial_Click);
			theToolBar.CommandLinks.Add(fillMaterial2);
			//---替换事件---
			PrjPrice thePrice					= (PrjPrice)m_GridPrice.PrjDataAccess;
			m_GridRationDetail.UIElement.COMM_REPLACE.Click += new ClickEventHandler(thePrice.TheDetail.COMM_REPLACE_Click);
			//---ckbFind事件---
			ckbFind.CheckedChanged			+= new EventHandler(ckbFind_CheckedChanged);
		
			// Copies from the price and ration grids are tagged with different clipboard formats.
			// The detail grid gets none here.
			m_GridPrice.TheClipFormatFormatEnum				= ClipBoardFormatEnum.EngineePrice;
			m_GridPriceRation.TheClipFormatFormatEnum		= ClipBoardFormatEnum.EngineeRation;
			Cursor.Current = Cursors.Default;
		}

		//从数据源加载数据到UI；
		protected override void DataFromSource2UI()
		{
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				// Load parameters: index 0 is the engineering type, index 1 is the user name from
				// the grid's data object.
				object[]	Data			= new object[2];
				Data[0]	= EngineeType;
				Data[1] = m_GridPrice.PrjDataAccess.UserName;

				m_GridPrice.UpdateData(true, Data);
				// The parents are linked only after the price grid has loaded, so each child grid
				// loads from its parent's current row.
				m_GridPriceRation.ParentGrid = m_GridPrice;
				m_GridRationDetail.ParentGrid = m_GridPriceRation;
			}
			catch(Exception ex)
			{
				ExceptionFinction.HandleOtherExption(ex); 
			}

			Cursor.Current = Cursors.Default;
		}
		
		//刷新行信息；
		protected override void FuncRefreshDataForSelected()
		{
			// The rows are saved first because the reloads below reset the grid cursors.
			int currRow_gridPrice			= m_GridPrice.Row;
			int currRow_gridPriceRation		= m_GridPriceRation.Row;
			int currRow_gridRationDetail	= m_GridRationDetail.Row;

			// isFresh stays true during the reload and is cleared at the end of the method.
			m_GridPriceRation.isFresh			= true;
			m_GridRationDetail.isFresh			= true;

			Price.TheGrid.UpdateData(true);
			addRation.RefreshDataForSelected();
			
			m_GridPrice.Row = currRow_gridPrice;
			try
			{
				// The ration grid reloads from the price grid's restored row. The detail grid then
				// reloads from the RationID in the saved ration row, read at Cols.Fixed plus the
				// column offset.
				m_GridPriceRation.UpdateData(true, Ration.getParentInfo(m_GridPrice));
				m_GridPriceRation.Row = currRow_gridPriceRation;

				
				object rationID	= m_GridPriceRation[currRow_gridPriceRation, m_GridPriceRation.Cols.Fixed + PrjPriceRationCols.RationID];
				m_GridRationDetail.UpdateData(true, rationID);
				m_GridRationDetail.Row = currRow_gridRationDetail;
			}
			catch(Exception)
			{
			}

			m_GridPriceRation.isFresh			= false;
			m_GridRationDetail.isFresh			= false;
			// Order matters: yellow and green both colour the FeeSortID cell, so a price found by
			// both checks ends up green.
			SetFaultPriceRed();	
			setGuSPriceFaultyellow();
			setSemiPriceFaultGreen();
		}

		//计算预算书中所有单价预算书
		protected override void FuncCalcluteAll()
		{
			// The user name is fixed to 'admin' and the type is inserted, e.g. type 2 gives "...
			// 'admin',2". Each returned row is then recalculated one by one.
			string		strSql	= "[DBO].[GS_ProjPrice_Select] 'admin',{0}";
			strSql				= string.Format(strSql, EngineeType);
			DataTable	dtPrice	= ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text, strSql).Tables[0];
			
			for(int i=0; i<dtPrice.Rows.Count; i++)
				ItemForm.m_PrjModule.m_prjRationDetailFoundation.CalcluteEngineePrice(dtPrice.Rows[i]);
		}

		protected override void AfterFuncCalcluteAll()
		{
			// After recalculation the same three highlight passes run as after a refresh.
			base.AfterFuncCalcluteAll();
			SetFaultPriceRed();	
			setGuSPriceFaultyellow();
			setSemiPriceFaultGreen();
		}
		//刷新检查出来的异常单价
		public void SetFaultPriceRed()
		{
			try
			{
				if (m_GridPrice.IsSelectionValid()==false) return;
				// Each grid row's PriceID (-1 when it is missing) is compared with the first
				// column of every result row. object.Equals on the boxed value also compares
				// types, so a match needs an Int32 column.
				DataTable dtPrice	= m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.StoredProcedure,"GS_ProjPrice_computeFault").Tables[0];
				for (int i=m_GridPrice.Rows.Fixed;i<m_GridPrice.Rows.Count;i++)
				{
					int PriceID=CommonCSharp.Function.ToInt(m_GridPrice[i,m_GridPrice.ColFixed + PrjPriceCols.PriceID],-1,false);
					for (int n=0;n<dtPrice.Rows.Count;n++)
					{
						if (dtPrice.Rows[n][0].Equals(PriceID))
						{
							m_GridPrice.GetCellRange(i,m_GridPrice.ColFixed + PrjPriceCols.Price).StyleNew.BackColor = Color.Red;
							break;							
						}
					}
				}				
			}
			catch(Exception)
			{
			}
		}

		public void setGuSPriceFaultyellow()
		{
			try
			{
				if (m_GridPrice.IsSelectionValid()==false) return;
				// The yellow pass runs only when the project property isShowGysNum is true.
				if(m_ItemForm.m_PrjModule.m_PrjProperty.isShowGysNum==false)return;
				
				DataTable dtPrice=m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.StoredProcedure,"Gs_Get_GsFeeWrong_Fetchfee").Tables[0];;
				for (int i=m_GridPrice.Rows.Fixed;i<m_GridPrice.Rows.Count;i++)
				{
					
					int PriceID=CommonCSharp.Function.ToInt(m_GridPrice[i,m_GridPrice.ColFixed + PrjPriceCols.PriceID],-1,false);
					for (int n=0;n<dtPrice.Rows.Count;n++)
					{
						if (dtPrice.Rows[n][0].Equals(PriceID))
						{
							m_GridPrice.GetCellRange(i,m_GridPrice.ColFixed + PrjPriceCols.FeeSortID).StyleNew.BackColor = Color.Yellow;
							break;							
						}
					}	
				}
			}
			catch(Exception)
			{
			}
		}

		public void setSemiPriceFaultGreen()
		{
			try
			{
				if (m_GridPrice.IsSelectionValid()==false) return;
				DataTable dtPrice		= m_ItemForm.m_PrjModule.ExecuteDataset(CommandType.StoredProcedure,"Gs_Get_SemiFeeWrong_Fetchfee").Tables[0];
				for (int i=m_GridPrice.Rows.Fixed;i<m_GridPrice.Rows.Count;i++)
				{
					int PriceID=CommonCSharp.Function.ToInt(m_GridPrice[i,m_GridPrice.ColFixed + PrjPriceCols.PriceID],-1,false);
					for (int n=0;n<dtPrice.Rows.Count;n++)
					{
						if (dtPrice.Rows[n][0].Equals(PriceID))
						{
							m_GridPrice.GetCellRange(i,m_GridPrice.ColFixed + PrjPriceCols.FeeSortID).StyleNew.BackColor = Color.Green;
							break;							
						}
					}	
				}
			}
			catch(Exception)
			{
			}
		}
		#endregion
		

		#region 控件函数
		//更新施工方法；
		private void TextSghf_TextChanged(object sender, EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			// The text is written into the ConstructPlan cell of the current price row on every
			// change.
			int index	= m_GridPrice.Row;
			if(index < m_GridPrice.Rows.Fixed || index>m_GridPrice.Rows.Count) return;
			m_GridPrice[index, m_GridPrice.ColFixed + PrjPriceCols.ConstructPlan, true] = TextSghf.Text;
			Cursor.Current = Cursors.Default;
		}
		
		//单价行发生改变时显示施工方法；
		private void m_GridPrice_SelChange(object sender, EventArgs e)
		{
			try
			{
				Cursor.Current			= Cursors.WaitCursor;
				int	theRow				= m_GridPrice.Row;
				if(theRow < m_GridPrice.Rows.Fixed || theRow>m_GridPrice.Rows.Count)return;

				object	planValue		= m_GridPrice[theRow, m_GridPrice.ColFixed + PrjPriceCols.ConstructPlan];
				// A null plan is shown as an empty box.
				TextSghf.Text			= planValue == null ? "" : planValue.ToString();
				Cursor.Current			= Cursors.Default;
				object	allowEditValue	= m_GridPrice[theRow, m_GridPrice.ColFixed + PrjPriceCols.allowEdit];
				// allowEdit is cast straight to bool. A null or non-bool value throws and goes to
				// the handler below.
				TextSghf.ReadOnly		= !(bool)allowEditValue;
			}
			catch(Exception ex)
			{
				ExceptionFinction.HandleOtherExption(ex, this); 
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		//使施工方法可编辑；
		private void m_GridPrice_AfterEdit(object sender, RowColEventArgs e)
		{
			// It re-applies read-only after any price edit, because allowEdit may have changed.
			int theRow	= m_GridPrice.Row;
			if(theRow < m_GridPrice.Rows.Fixed || theRow>m_GridPrice.Rows.Count) return;
			object	allowEditValue	= m_GridPrice[theRow, m_GridPrice.ColFixed + PrjPriceCols.allowEdit];
			TextSghf.ReadOnly		= !(bool)allowEditValue;
		}

		//刷新定额人材机行的小计；
		private void m_GridPriceRation_AfterEdit(object sender, RowColEventArgs e)
		{
			// Subtracting the fixed columns gives the logical column index. Only SubPrice edits
			// trigger a subtotal refresh.
			int	theCol	= e.Col - m_GridPriceRation.Cols.Fixed;
			if(theCol==PrjPriceRationCols.SubPrice)
				addRation.RefreshSubprice();
		}

		private void ckbFind_CheckedChanged(object sender, EventArgs e)
		{
			// Unchecking reloads the full price list with null parameters.
			if (ckbFind.CheckState==CheckState.Unchecked)
			{
				m_GridPrice.UpdateData(true,null);
			}
			else
			{
				// An empty search text or an invalid selection leaves the grid unfiltered.
				string priceCode=txtfind.Text.Trim();		
				if (priceCode.Equals("")) return;
				if (m_GridPrice.IsSelectionValid()==false) return;
                // The query collects the IDs of prices whose detail rows use a code matching the
                // text by name or code in the material, machine, assort and manual tables, or in
                // prices with pricesort 4. Single quotes are doubled before formatting.
                string strSql = "select distinct priceid  from dbo.ProjPriceDetail where Gljcode in( select gljcode from dbo.PriceMaterial where name='{0}' or gljcode='{0}' union select gljcode from dbo.PriceMachine where name='{0}' or gljcode='{0}' union select assortcode from dbo.PriceAssort where name='{0}' or assortcode='{0}' union select gljcode from dbo.PriceManual where name='{0}' or gljcode='{0}' union select pricecode from ProjPrice where pricesort=4  and (name='{0}' or pricecode='{0}'))";
				strSql=string.Format(strSql,priceCode.Replace("'","''"));				
				DataTable dtPrice	= ItemForm.m_PrjModule.ExecuteDataset(CommandType.Text,strSql).Tables[0];
				// The loop walks backwards so that RemoveItem does not shift rows still to be
				// checked. It runs down to Rows.Fixed, so the first data row is tested as well.
				for (int i=m_GridPrice.Rows.Count-1; i>=m_GridPrice.Rows.Fixed; i--)
				{
					int PriceID=CommonCSharp.Function.ToInt(m_GridPrice[i,m_GridPrice.ColFixed + PrjPriceCols.PriceID],-1,false);
					bool bRet=true;
					for (int n=0;n<dtPrice.Rows.Count;n++)
					{
						// The ID is parsed from its string form, so a non-numeric value throws.
						if (PriceID==int.Parse(dtPrice.Rows[n][0].ToString()))
						{
							bRet=false;
							break;
						}
					}
					// Rows are removed only from the grid, not from the data. Example: PriceIDs
					// 10, 11 and 12 with a result of {11} remove the rows holding 12 and 10.
					if (bRet)	m_GridPrice.RemoveItem(i);
				}
			}
		}

		#endregion

		#region 控件属性

		public override BaseGrid[] SortedBaseGrid
		{
			get
			{
				// The order is price, ration, detail, which is the same parent order set in
				// DataFromSource2UI.
				BaseGrid[] theGrids		= new BaseGrid[3];
				theGrids[0]					= m_GridPrice;
				theGrids[1]					= m_GridPriceRation;
				theGrids[2]					= m_GridRationDetail;
				return theGrids;
			}
		}

		#endregion


		//---可编辑的设定--//
		//复写EnableAllowEdit
		protected override void EnableAllowEdit()
		{
			base.EnableAllowEdit();
			// In edit mode the ration add command reads "选择定额" and Tag is the string "1".
			// DisableAllowEdit sets "查看定额" and "0".
			TextSghf.Enabled				= true;

			m_GridPriceRation.UIElement.COMM_ADD.Enabled					= true;
			m_GridPriceRation.UIElement.COMM_ADD.Text						= "选择定额";
			m_GridPriceRation.UIElement.COMM_ADD.ToolTipText				= "选择定额";
			m_GridPriceRation.Tag											= "1";
		}

		//复写DisableAllowEdit
		protected override void DisableAllowEdit()
		{
			base.DisableAllowEdit();
			TextSghf.Enabled				= true;

			m_GridPriceRation.UIElement.COMM_ADD.Enabled					= true;
			m_GridPriceRation.UIElement.COMM_ADD.Text						= "查看定额";
			m_GridPriceRation.UIElement.COMM_ADD.ToolTipText				= "查看定额";
			m_GridPriceRation.Tag											= "0";
		}
		//---可编辑的设定--//
        private void btnClass_Click(object sender, EventArgs e)
        {

        }
	}
}
