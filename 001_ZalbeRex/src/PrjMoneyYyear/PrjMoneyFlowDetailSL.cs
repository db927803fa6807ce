/*
 * Drives the money-flow detail grid that sits under a parent money-flow grid: each time the
 * parent's current row changes, the detail rows are reloaded for that row's sort ID and tree ID,
 * and a note label is updated. The parent row's tree ID and sort ID, together with each detail
 * row's money-sort cell, decide which cells may be edited, which cells are blanked or highlighted
 * when drawn, and which caption the grid gets. Column positions come from the static offsets in
 * PrjMoneyFlowDetailSLCols, which are added to the grid's fixed-column count. Loading and saving
 * go through the GS_MoneyFLow_detail stored procedures, with parameters built by ParameterDefine.
 */
using System;
using System.Data;
using System.Drawing;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Collections;
using ZalbeRex.Function;
using ZalbeRex.Static;

namespace ZalbeRex
{
	namespace PrjMoneyYyear
	{
		/// <summary>
		/// Column offsets of the detail grid, added to the fixed-column count before use. The
		/// yearly columns YP1 to YP25 occupy offsets 8 to 32 in one run, so code below tests them
		/// as a single range. These fields are static but not readonly, so changing one moves every
		/// lookup that uses it.
		/// </summary>
		public class PrjMoneyFlowDetailSLCols
		{
			public PrjMoneyFlowDetailSLCols()
			{
			}
			public static int colSortID = 0;
			public static int colTreeID = 1;
			public static int colTreecode=2;
			public static int colcode = 3;
			public static int colname = 4;
			public static int coltotalMoney = 5;
			public static int colSomeperccent = 6;
			public static int colfitureyear = 7;
			public static int colYP1 = 8;
			public static int colYP2 = 9;
			public static int colYP3 = 10;
			public static int colYP4 = 11;
			public static int colYP5 = 12;
			public static int colYP6 = 13;
			public static int colYP7 = 14;
			public static int colYP8 = 15;
			public static int colYP9 = 16;
			public static int colYP10 = 17;
			public static int colYP11 = 18;
			public static int colYP12 = 19;
			public static int colYP13 = 20;
			public static int colYP14 = 21;
			public static int colYP15 = 22;
			public static int colYP16 = 23;
			public static int colYP17 = 24;
			public static int colYP18 = 25;
			public static int colYP19 = 26;
			public static int colYP20 = 27;
			public static int colYP21 = 28;
			public static int colYP22 = 29;
			public static int colYP23 = 30;
			public static int colYP24 = 31;
			public static int colYP25 = 32;
			
			public static int colmoneysort = 33;
			public static int colMemo=34;
		}

		public class PrjMoneyFlowDetailSL : PrjDataAccess
		{
			public PrjMoneyFlowDetailSL()
			{
			}
			/// <summary>
			/// Builds the header text from the parent's current sort ID. Sorts 1 to 4 title offsets
			/// 6 and 7 as 比例 and fixturenum, sorts 5 and 6 as somepercent and 到货周期, and any other
			/// sort as somepercent and fixturenum. The amount unit and the number of years then
			/// shape the final caption.
			/// </summary>
			public override string GridCaption
			{
				get{
					int sortid=1;
					try{
						// The sort ID is read from the parent grid using PrjMoneyFlowCols offsets;
						// any failure, such as no parent row or non-numeric text, falls back to
						// sort 1.
						sortid=int.Parse(TheGrid.ParentGrid[TheGrid.ParentGrid.Row,TheGrid.ParentGrid.Cols.Fixed+PrjMoneyFlowCols.colSortID] .ToString());
					}
					catch(System.Exception err)
					{
						sortid=1;
					}
					string result="";
					switch(sortid)
					{
						case 1:
						case 2:
						case 3:
						case 4:
							result = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|"+
								"比例|fixturenum|"+
								"YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|"+
								"moneysort|备注";
							break;
						case 5:
						case 6:
							result ="SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|"+
								"somepercent|到货周期|"+
								"YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|"+
								"moneysort|备注";
							break;
						default:
							result = "SortID|TreeID|TreeCode|编号|工程或费用名称|投资合计({0}元)|"+
								"somepercent|fixturenum|"+
								"YP1|YP2|YP3|YP4|YP5|YP6|YP7|YP8|YP9|YP10|YP11|YP12|YP13|YP14|YP15|YP16|YP17|YP18|YP19|YP20|YP21|YP22|YP23|YP24|YP25|"+
								"moneysort|备注";
							break;
					}
					// A calculation unit of 1 (within 0.00001) leaves the total header as 投资合计(元);
					// any other unit inserts 万, giving 投资合计(万元).
					if(System.Math.Abs (this.TheModule.m_PrjProperty.CalcluteUnit-1)<0.00001m)
						result= string.Format(result,"");
					else
						result= string.Format(result,"万");
					int year=1;
					try
					{
						// Only the first row's yearsum is used; a missing row or a null value
						// makes the parse fail, and the year count then falls back to 1.
						string sql1 = "Select top 1 yearsum from DBO.ProjTableYearSetup";
						object oocount = this.TheModule.ExecuteScalar (CommandType.Text, sql1) ;
						year = int.Parse (oocount.ToString ());
					}
					catch(System.Exception err)
					{
						year=1;
					}
					return this.getCaptionMoneyShow(year,result);
				}
			}

			public override int DataColFrozen
			{get{return 5;}}
			
			/// <summary>
			/// Loads the detail rows through GS_MoneyFLow_detail_Select;
			/// ParameterDefine.get_SELECT_MoneyFlow turns whatever row object the caller passes
			/// into the SqlParameters.
			/// </summary>
			public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
			{
				
				System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
				cmd.Connection = this.m_Connection;
				cmd.CommandType = System.Data.CommandType.StoredProcedure;
				cmd.CommandText = "GS_MoneyFLow_detail_Select";
				System.Data.SqlClient.SqlParameter[] pars = ZalbeRex.Static.ParameterDefine.get_SELECT_MoneyFlow(row);
				for(int i=0;i<pars.Length;i++)
				{
					cmd.Parameters.Add(pars[i]);
				}

				return cmd;
			}

			/// <summary>
			/// Saving mirrors loading: GS_MoneyFLow_detail_Update runs with parameters that
			/// ParameterDefine.get_UPDATE_MoneyFlow derives from the given row.
			/// </summary>
			public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
			{
				System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();
				cmd.Connection = this.m_Connection;
				cmd.CommandType = System.Data.CommandType.StoredProcedure;
				cmd.CommandText = "GS_MoneyFLow_detail_Update";
				System.Data.SqlClient.SqlParameter[] pars = ZalbeRex.Static.ParameterDefine.get_UPDATE_MoneyFlow(row);
				for(int i=0;i<pars.Length;i++)
				{
					cmd.Parameters.Add(pars[i]);
				}

				return cmd;
			}

            /// <summary>
            /// Adjusts how each cell paints, using three values from its row. Any exception, such
            /// as an empty money-sort or tree-ID cell, ends the method silently, and the cell then
            /// paints unchanged.
            /// </summary>
            public override void OnDrawOwnerCell(BaseGrid grid, C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
            {
                try
                {
                    int fixc = grid.ColFixed;
                    int moneySort = int.Parse(grid[e.Row, fixc + PrjMoneyFlowDetailSLCols.colmoneysort].ToString());
                    int treeid = int.Parse(grid[e.Row, fixc + PrjMoneyFlowDetailSLCols.colTreeID].ToString());
                    int sortid = int.Parse(grid[e.Row, fixc + PrjMoneyFlowDetailSLCols.colSortID].ToString());
                    // Total and yearly cells whose absolute value is under 0.00001 paint as blank
                    // text. The cast expects a boxed decimal; anything else throws, which also
                    // skips the highlight step below for that cell.
                    if (e.Col >= fixc + PrjMoneyFlowDetailSLCols.coltotalMoney && e.Col <= fixc + PrjMoneyFlowDetailSLCols.colYP25
                        && System.Math.Abs((decimal)grid[e.Row, e.Col]) < 0.00001m)
                    {
                        e.Text = "";
                    }
                    // Only summary rows with tree ID -100 or -200 get the percent cell coloured
                    // YellowGreen, and only when the row's money sort is none of 1, 2, 3, 6 and 8.
                    if (treeid == -100 || treeid == -200)
                    { //合计项目必须分月，所以不能输入“到货周期”项，也是不能输入“备注”项
                        if (e.Col == fixc + PrjMoneyFlowDetailSLCols.colSomeperccent
                            && (moneySort != 1 && moneySort != 2 && moneySort != 3 && moneySort != 6 && moneySort != 8))
                            grid.GetCellRange(e.Row, e.Col).StyleNew.BackColor = System.Drawing.Color.YellowGreen;
                    }
                }
                catch (System.Exception err)
                {
                }
            }

			/// <summary>
			/// Renames the yearly headers to 第1年, 第2年 and so on, up to the smaller of the year
			/// count and the number of YP tokens found. The regex is greedy, so YP10 matches whole
			/// rather than as YP1. Replacement runs from the last match back to the first: each new
			/// label has a different length, and working forward would shift the stored indexes of
			/// later matches. Example: year 3 turns YP1, YP2 and YP3 into 第1年, 第2年 and 第3年 and
			/// leaves YP4 to YP25 alone; a year of 0 or less changes nothing.
			/// </summary>
			private string getCaptionMoneyShow(int year,string oldCaption)
			{
				string pattern = "YP[0-9]+";
				Regex r=new Regex(pattern, RegexOptions.Compiled);
				MatchCollection match=r.Matches(oldCaption);
				int count=match.Count<year?match.Count:year;
				for(int i=count-1;i>=0;i--)
				{
					string change="第"+(i+1)+"年";
					oldCaption=CommonCSharp.Function.ReplaceStringRange(oldCaption,change,match[i].Index,match[i].Length);
				}
				return oldCaption;
			}

            /// <summary>
            /// Reloads the detail grid whenever the parent selection moves, then sets the note
            /// label. Nothing happens without a parent grid, or when its current row is a fixed row
            /// or lies past the end.
            /// </summary>
            public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
            {
                if (parendGrid == null) return;
                if (parendGrid.Row < parendGrid.Rows.Fixed || parendGrid.Row >= parendGrid.Rows.Count) return;
                Row parentCurrentRow = parendGrid.Rows[parendGrid.Row];

                // -9000 matches none of the special IDs below, so a parent row with unreadable IDs
                // gets the plain note.
                int sortid = -9000;
                int treeid = -9000;
                try
                {
                    sortid = int.Parse(parentCurrentRow[parendGrid.ColFixed + PrjMoneyFlowColSLs.colSortID].ToString());
                    treeid = int.Parse(parentCurrentRow[parendGrid.ColFixed + PrjMoneyFlowColSLs.colTreeID].ToString());
                }
                catch (System.Exception err)
                { }
                // The reload receives the sort ID and then the tree ID, in that order. A load
                // failure goes to the shared exception handler, and the note is still updated
                // afterwards.
                System.Collections.ArrayList pars = new System.Collections.ArrayList();
                pars.Add(sortid);
                pars.Add(treeid);
                try
                {
                    TheGrid.UpdateData(true, pars, null);
                }
                catch (System.Exception err)
                {
                    ZalbeRex.Function.ExceptionFinction.HandleOtherExption(err, null);
                }
                // 说明
                Label lblNote = (Label)(TheGrid.UserData);
                // TheGrid.UserData must hold the note Label. Tree ID -100 gets the building-works
                // prompt and -200 the installation-works prompt, both in red.
                if (treeid == -100)
                {
                    lblNote.Text = "资金流详细: 当前可输入或修改建筑工程各项比例参数";
                    lblNote.ForeColor = Color.Red;
                }
                else if (treeid == -200)
                {
                    lblNote.Text = "资金流详细: 当前可输入或修改安装工程各项比例参数";
                    lblNote.ForeColor = Color.Red;
                }
                else
                {
                    // A leaf parent row of sort 5 or 6 gets the equipment arrival-cycle prompt;
                    // the early return keeps the default black text below from overwriting it.
                    if (this.IshaveNoSon(parentCurrentRow)
                        && ( sortid == 5 || sortid == 6))
                    {
                        lblNote.Text = "资金流详细: 当前可输入或修改设备到货周期参数";
                        lblNote.ForeColor = Color.Red;
                        return;
                    }
                    lblNote.Text = "资金流详细:";
                    lblNote.ForeColor = Color.Black;
                }
            }

            /// <summary>
            /// Decides whether a cell may be edited by applying rules in sequence. Each rule may
            /// set or clear e.Cancel, so later rules win and their order matters. First, only the
            /// name and code columns stay open unless the parent row is a leaf. The total, percent
            /// and fixture-year columns are then closed. Percent reopens for tree ID -100 with sort
            /// 1 and for -200 with sort 3. Fixture year reopens on money sort 2 under a leaf of
            /// sort 5 or 6. Yearly columns are always closed. Finally, some money sorts under -100
            /// or -200 keep only name and code open.
            /// </summary>
            public override void OnBeforeEdit(BaseGrid grid, RowColEventArgs e)
			{
				base.OnBeforeEdit(grid,e);
				if(grid.ParentGrid.Row < grid.ParentGrid.Rows.Fixed || grid.ParentGrid.Row >= grid.ParentGrid.Rows.Count) return;
				Row  parentCurrentRow = grid.ParentGrid.Rows[grid.ParentGrid.Row];
				// The row's money sort is parsed outside any try block, so an empty or non-numeric
				// money-sort cell makes the edit check throw.
				int moneysort = int.Parse(grid[grid.Row,grid.Cols.Fixed+PrjMoneyFlowDetailSLCols.colmoneysort].ToString());
				// The -9000 defaults mean an unreadable parent row triggers none of the tree or
				// sort exceptions below.
				int treeid = -9000;
				int sortid = -9000;
				try
				{
					sortid = int.Parse(parentCurrentRow[grid.ParentGrid.ColFixed + PrjMoneyFlowColSLs.colSortID].ToString());
					treeid = int.Parse(parentCurrentRow[grid.ParentGrid.ColFixed + PrjMoneyFlowColSLs.colTreeID].ToString());
				}
				catch(System.Exception err)
				{}
				// 1. 工程或者费用名称费只能是编号名称字段允许输入
				if(! (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colname 
					|| e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colcode
					|| this.IshaveNoSon(parentCurrentRow)) )  
					e.Cancel = true;
				//  同一行内的第一列投资合计和比例列，及第二列建安费是无法输入的,也不能输入或修改每年的资金比例或每年的设备到货周期
				if (e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colSomeperccent
					|| e.Col == grid.Cols.Fixed +PrjMoneyFlowDetailSLCols.colfitureyear
					|| e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.coltotalMoney ) 
					e.Cancel = true;

					//成本构成比例的相对输入
					//i. 建筑工程 比便第一行可点击输入，别的行均不能输入
					if(treeid == -100 && sortid == 1 && e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colSomeperccent)
						e.Cancel = false;
					//ii. 安装工程，  比便第三行可点击输入，别的行均不能输入
					if(treeid == -200 && sortid == 3 && e.Col == grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colSomeperccent)
						e.Cancel = false;
					// 3) 设备裝置费和备工费内容的到货周期可进行输入
				if(this.IshaveNoSon(parentCurrentRow) && (sortid == 5 || sortid == 6))
					if(moneysort == 2 && e.Col == grid.Cols.Fixed +PrjMoneyFlowDetailSLCols.colfitureyear)
						e.Cancel = false;
				
				// 各年不允许输,中的双击输入值
				if(e.Col >= grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colYP1 && e.Col <= grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colYP25)
					e.Cancel = true;

				//合计项目必须分月，所以不能输入“到货周期”项，也是不能输入“备注”项
				if(treeid == -100)
				{
					// Example: parent tree ID -100, sort 1, row money sort 4, percent column. The
					// second rule closes it, the third reopens it and this switch leaves it alone,
					// so the cell is editable; with money sort 1, this switch closes it again.
					switch(moneysort)
					{
						case 1:
						case 2:
						case 3:
						case 6:
						case 8:
							if(e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colname && e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colcode)
								e.Cancel = true;
							break;
					}
				}
				// Tree ID -200 locks the same money sorts as -100 except sort 1, so a sort-1 row
				// under -200 keeps whatever the earlier rules decided.
				if(treeid == -200)
				{
					switch(moneysort)
					{
						case 2:
						case 3:
						case 6:
						case 8:
							if(e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colname && e.Col != grid.Cols.Fixed + PrjMoneyFlowDetailSLCols.colcode)
								e.Cancel = true;
							break;
					}
				}
            }

            /// <summary>
            /// A parent row counts as a leaf when TreeFunction.NodeIsLeaf reports its tree node as
            /// one; both the edit rules and the note depend on this.
            /// </summary>
            private bool IshaveNoSon(Row row)
            { return ZalbeRex.Function.TreeFunction.NodeIsLeaf(row.Node); }

            /// <summary>
            /// Gives the memo column a drop-down built from a pipe-separated list that includes
            /// 次要设备.
            /// </summary>
            public override void OnBeforeShowGrid(BaseGrid grid)
            {
                base.OnBeforeShowGrid(grid);
                ((RowCol)grid.Cols[grid.ColFixed + PrjMoneyFlowDetailSLCols.colMemo]).ComboList = "||次要设备";
            }

            /// <summary>
            /// After the code cell is edited, its text is copied into the parent grid's current row
            /// at the same absolute column number. This relies on the parent's code column sitting
            /// at the same position as the detail's.
            /// </summary>
            public override void AfterEdit(BaseGrid grid, RowColEventArgs e)
            {
                base.AfterEdit(grid, e);
                // 费用名称>编号字段联动
                if (e.Col == grid.ColFixed + PrjMoneyFlowDetailSLCols.colcode)
                {
                    grid.ParentGrid[grid.ParentGrid.Row, e.Col] = grid[e.Row, e.Col].ToString();
                }
            }



		}
		/// <summary>
		/// Column positions for another grid layout; unlike the offsets above, they are readonly
		/// and cannot be reassigned at run time.
		/// </summary>
		public class PrjMoneyPeopleMoveCols
		{
			public PrjMoneyPeopleMoveCols()
			{
			}
			public static readonly int Coltreeid = 0; 
			public static readonly int Coltreecode = 1; 
			public static readonly int Colcode = 2;
			public static readonly int Colname = 3;
			public static readonly int ColUnit = 4;
			public static readonly int Colamount = 5;
			public static readonly int Colprice = 6;
			public static readonly int Colformula = 7;
			public static readonly int Coltotol = 8;
			public static readonly int Colmemo=9;
			public static readonly int Colcodesort=10;
		}
	}
}
