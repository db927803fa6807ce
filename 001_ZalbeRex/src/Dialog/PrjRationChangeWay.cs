/*
 * Drives a grid of change ways that belong to the row selected in a parent grid. Selecting a
 * parent row stores its main id and reloads this grid through a stored procedure. Ticking a way's
 * select cell clears every other tick and caches that way's detail codes, quantities and change
 * operators in MainChange. When the ticked way has a nonzero quantity, a dialog asks for a target
 * quantity, and the cached quantities are rescaled or interpolated against a neighbouring row.
 * getUpdateStrHS turns such arrays into a '|'-separated batch of UPDATE statements on
 * ProjRationDetail that set or extend each item's ChangeFormula. The ration code comes from
 * TheGrid.UserData and the sort from TheGlobalRationSort, so both must be set before any detail
 * query runs.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using System.Collections;

namespace ZalbeRex.Dialog
{
	public class PrjRationChangeWay : PrjDataAccess
	{
		public int _rationsort;
		public object _mainId = -1;
		/// <summary>
		/// Change way id of the row last handled by AfterEdit; a cell that does not convert falls
		/// back to 0.
		/// </summary>
		public int _changewayID =-1;
		/// <summary>
		/// Cache filled by AfterEdit and keyed by changewayid plus a suffix: "_1" holds the
		/// string[] of gljcodes, "_2" the double[] of quantities and "_3" the string[] of change
		/// operators, all with the same length and order.
		/// </summary>
		public Hashtable MainChange = new Hashtable();
		/// <summary>
		/// Set to true only when the quantity dialog returned OK and the cached quantities were
		/// recomputed; AfterEdit resets it to false on every call.
		/// </summary>
		public bool _isInsterup = false;
		public PrjRationChangeWay()
		{
			// Five '|'-separated headers: id, mainid, change way, quantity and whether selected.
			GridCaption="编号|mainid|调整方案|数量|是否选择";
		}

		/// <summary>
		/// Loads the ways of the current parent row by passing the global ration sort and _mainId
		/// to the select procedure; the row argument is not read.
		/// </summary>
		public override SqlCommand Get_SelectCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection=this.m_Connection;
			cmd.CommandType=System.Data.CommandType.StoredProcedure;
			cmd.CommandText="GS_000RationChangeWay_Select";
			cmd.Parameters.Add(new SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, true, ((System.Byte)(10)), ((System.Byte)(0)), "", DataRowVersion.Proposed, TheGlobalRationSort.ID));
			cmd.Parameters.Add(new SqlParameter("@mainid", SqlDbType.Int, 4, ParameterDirection.Input, true, ((System.Byte)(10)), ((System.Byte)(0)), "", DataRowVersion.Proposed, this._mainId));			
		
			return cmd;
		}

		/// <summary>
		/// Saves only the select flag: the procedure receives the row's changewayid and isselect
		/// cells, so edits to other columns are never written.
		/// </summary>
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand cmd = new SqlCommand();
			cmd.Connection=this.m_Connection;
			cmd.CommandType=System.Data.CommandType.StoredProcedure;
			cmd.CommandText="GS_000RationChangeWay_UPDATE";
			DataRow dr = (DataRow) row;
			cmd.Parameters.Add(new SqlParameter("@changewayid", SqlDbType.Int, 4, ParameterDirection.Input, true, ((System.Byte)(10)), ((System.Byte)(0)), "", DataRowVersion.Proposed, dr[(int)PrjRationChangeWayCol.Calchangewayid]));	
			cmd.Parameters.Add(new SqlParameter("@isselect", SqlDbType.Bit, 1,ParameterDirection.Input,true,((System.Byte)(0)), ((System.Byte)(0)),"",DataRowVersion.Proposed,dr[(int)PrjRationChangeWayCol.calISselect]));
			return cmd;
		}

		/// <summary>
		/// Cancels editing on every column except the select column, which keeps AfterEdit's select
		/// logic the only path by which the user changes this grid.
		/// </summary>
		public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			if(e.Col!= grid.ColFixed + (int) PrjRationChangeWayCol.calISselect)
				e.Cancel = true;
		}

		/// <summary>
		/// Runs after the base handler so this grid reloads for the newly selected parent row.
		/// </summary>
		public override void OnParentGrid_SelChange(BaseGrid parendGrid, BaseGrid theGrid)
		{
			base.OnParentGrid_SelChange (parendGrid, theGrid);
			if ( parendGrid == null ) return ;
			// A parent grid with no data rows, or a cursor on a fixed row, leaves _mainId and the
			// grid unchanged.
			if ( parendGrid.Row < parendGrid.Rows.Fixed || parendGrid.Row >= parendGrid.Rows.Count ) return ;

			_mainId = parendGrid[parendGrid.Row , parendGrid.ColFixed + (int) PrjRationChangeMainCol.CalMainID];
			// The reload must come after _mainId is set, because Get_SelectCommand reads it.
			theGrid.UpdateData();

		}

		/// <summary>
		/// Handles a change to a select cell by rebuilding this way's entries in MainChange.
		/// Unticking removes them. Ticking keeps the tick on this row alone and stores the way's
		/// detail rows, with quantities taken as stored or recomputed from the dialog's answer.
		/// </summary>
		public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			base.AfterEdit (grid, e);
			bool isChecked = false;
			_isInsterup =false;
			// isChecked stays false for any other column, which sends control to the branch that
			// only removes cache entries.
			if (e.Col == grid.Cols.Fixed +(int) PrjRationChangeWayCol.calISselect)
				isChecked =(bool) grid[e.Row , e.Col];
			this._changewayID = CommonCSharp.Function.ToInt(grid[e.Row, grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
			// With changewayid 42 the keys are "42_1", "42_2" and "42_3".
			object codekey = _changewayID.ToString()+"_1";
			object numberkey = _changewayID.ToString()+"_2";
			object changekey = _changewayID.ToString()+"_3";
			if (isChecked)
			{
				// Clears the select cell on every other data row, so at most one way under a
				// parent row is ticked.
				for (int i = grid.Rows.Fixed ; i < grid.Rows.Count ; i++)
				{
					if (i == e.Row )continue;		
					grid[ i ,e.Col,true] = false;
				}
				double Cnumber =0;
				Cnumber = CommonCSharp.Function.ToDouble(grid[e.Row , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calnumber],0,false);
				// The dialog is offered only when the quantity is nonzero beyond 0.0001 and at
				// least one data row exists; otherwise the stored detail quantities are cached
				// unchanged.
				if(System.Math.Abs(Cnumber)> 0.0001 && grid.Rows.Count>=1+grid.Rows.Fixed)
				{
					double resultnumer=0;
					// The way's own quantity is passed to the dialog, and its Model property
					// returns the quantity the user wants.
					ZalbeRex.Dialog.DlgInsertDetail.DlgRationChangeModel myDlg = new ZalbeRex.Dialog.DlgInsertDetail.DlgRationChangeModel(Cnumber,"");
					myDlg.ShowDialog();
					if (myDlg.DialogResult == DialogResult.OK)
					{
						
						resultnumer =myDlg.Model;
						string[] gljcode=null;
						double[] number=null;
						string[] changecode=null;
						// With a single data row there is no neighbour to interpolate against, so
						// each detail quantity is scaled in proportion to the new quantity.
						if (grid.Rows.Count == 1+grid.Rows.Fixed)
						{
							_isInsterup =true;
							double firstnumber =Cnumber;
							int nextId = -1;
							nextId =CommonCSharp.Function.ToInt(grid[e.Row , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
							System.Data.DataTable dtDetail =GetChangeDetail(nextId);
							
							gljcode =new string[dtDetail.Rows.Count];
							number =new double[dtDetail.Rows.Count];
							changecode =new string[dtDetail.Rows.Count];
							for (int i =0 ; i<dtDetail.Rows.Count ; i++ )
							{
								gljcode[i] = dtDetail.Rows[i]["gljcode"].ToString();
								double tempnumber1 =CommonCSharp.Function.ToDouble(dtDetail.Rows[i]["number"],0,false);
								// Example: detail quantity 5, way quantity 10, answer 14 gives
								// 5*14/10 = 7.
								double tempresult = tempnumber1 *resultnumer/firstnumber;
								number[i]=tempresult;
								changecode[i] = dtDetail.Rows[i]["changecode"].ToString();

							}								
						}
						else
						{							
							  _isInsterup =true;
							  double firstnumber =Cnumber;								
							  double lastnumber=0;
							  int lastId = -1;
							  // The neighbour is the row above when the edited row is the last
							  // row, and the row below otherwise.
							  if(e.Row +1 == grid.Rows.Count)
							  {
								  lastnumber=CommonCSharp.Function.ToDouble(grid[e.Row -1 , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calnumber],0,false);
								  lastId = CommonCSharp.Function.ToInt(grid[e.Row -1 , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
							  }
							  else
							  {
								  lastnumber=CommonCSharp.Function.ToDouble(grid[e.Row +1 , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calnumber],0,false);
								  lastId = CommonCSharp.Function.ToInt(grid[e.Row +1 , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
							  }
							  int nextId = CommonCSharp.Function.ToInt(grid[e.Row , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
							  // Details of the ticked way and of its neighbour; their quantities
							  // are the two points of a straight line.
							  System.Data.DataTable dtDetail1 =GetChangeDetail(nextId);
							  System.Data.DataTable dtDetail2 =GetChangeDetail(lastId);

							  gljcode =new string[dtDetail1.Rows.Count];
							  number =new double[dtDetail1.Rows.Count];
							  changecode =new string[dtDetail1.Rows.Count];
							for (int i =0 ; i<dtDetail1.Rows.Count ; i++ )
							{
								gljcode[i] = dtDetail1.Rows[i]["gljcode"].ToString();
								double tempnumber1 =CommonCSharp.Function.ToDouble(dtDetail1.Rows[i]["number"],0,false);
								// Rows of the two detail tables are paired by position, so both
								// ways must list the same items in the same order, and the
								// neighbour needs at least as many rows.
								double tempnumber2 =CommonCSharp.Function.ToDouble(dtDetail2.Rows[i]["number"],0,false);
								// Linear interpolation through (way quantity, detail quantity)
								// pairs. Example: ticked way 10 with detail 5, neighbour 20 with
								// detail 8, answer 14 gives 5 + (5-8)*(14-10)/(10-20) = 6.2. Equal
								// quantities on the two ways make the divisor zero.
								double tempresult = tempnumber1 + (tempnumber1 - tempnumber2)*(resultnumer - firstnumber)/(firstnumber - lastnumber);
								number[i]=tempresult;
								changecode[i] = dtDetail1.Rows[i]["changecode"].ToString();
								
							}								
						}
						// Old entries are removed first because Hashtable.Add throws on a key that
						// already exists.
						if(MainChange.ContainsKey(codekey))
							MainChange.Remove(codekey);
						if(MainChange.ContainsKey(numberkey))
							MainChange.Remove(numberkey);
						if(MainChange.ContainsKey(changekey))
							MainChange.Remove(changekey);
						MainChange.Add(codekey,gljcode);
						MainChange.Add(numberkey,number);
						MainChange.Add(changekey,changecode);
					}
					else
					{
						// Cancelling the dialog caches the way's detail quantities exactly as
						// stored, without scaling.
						int nextId = -1;
						nextId =CommonCSharp.Function.ToInt(grid[e.Row , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
						System.Data.DataTable dtDetail =GetChangeDetail(nextId);
						
						string[] gljcode1 =new string[dtDetail.Rows.Count];
						double[] number1 =new double[dtDetail.Rows.Count];
						string[] changecode1 =new string[dtDetail.Rows.Count];
						for (int i =0 ; i<dtDetail.Rows.Count ; i++ )
						{
							gljcode1[i] = dtDetail.Rows[i]["gljcode"].ToString();
							number1[i] = CommonCSharp.Function.ToDouble(dtDetail.Rows[i]["number"],0,false);							
							changecode1[i] = dtDetail.Rows[i]["changecode"].ToString();

						}
						
						if(MainChange.ContainsKey(codekey))
							MainChange.Remove(codekey);
						if(MainChange.ContainsKey(numberkey))
							MainChange.Remove(numberkey);
						if(MainChange.ContainsKey(changekey))
							MainChange.Remove(changekey);
						MainChange.Add(codekey,gljcode1);
						MainChange.Add(numberkey,number1);
						MainChange.Add(changekey,changecode1);
					}
				}
				else
				{
					// Zero quantity, or no data row: the detail is cached as stored, the same as
					// on a cancelled dialog.
					int nextId = -1;
					nextId =CommonCSharp.Function.ToInt(grid[e.Row , grid.Cols.Fixed +(int) PrjRationChangeWayCol.Calchangewayid],0,false);
					System.Data.DataTable dtDetail =GetChangeDetail(nextId);
						
					string[] gljcode2 =new string[dtDetail.Rows.Count];
					double[] number2 =new double[dtDetail.Rows.Count];
					string[] changecode2 =new string[dtDetail.Rows.Count];
					for (int i =0 ; i<dtDetail.Rows.Count ; i++ )
					{
						gljcode2[i] = dtDetail.Rows[i]["gljcode"].ToString();
						number2[i] = CommonCSharp.Function.ToDouble(dtDetail.Rows[i]["number"],0,false);							
						changecode2[i] = dtDetail.Rows[i]["changecode"].ToString();
						
					}
					if(MainChange.ContainsKey(codekey))
						MainChange.Remove(codekey);
					if(MainChange.ContainsKey(numberkey))
						MainChange.Remove(numberkey);
					if(MainChange.ContainsKey(changekey))
						MainChange.Remove(changekey);
					MainChange.Add(codekey,gljcode2);
					MainChange.Add(numberkey,number2);
					MainChange.Add(changekey,changecode2);
				}
			}
			else
			{
				// Unticking drops this way's three entries, so nothing for it is left in
				// MainChange.
				if(MainChange.ContainsKey(codekey))
					MainChange.Remove(codekey);
				if(MainChange.ContainsKey(numberkey))
					MainChange.Remove(numberkey);
				if(MainChange.ContainsKey(changekey))
					MainChange.Remove(changekey);
			}
		}

		/// <summary>
		/// Reads code, amount and unit of every detail item of the current ration in the current
		/// ration sort; single quotes in the code are doubled before it enters the SQL text.
		/// </summary>
		public System.Data.DataTable GetRationDetail()
		{
			string rationcode = TheGrid.UserData.ToString();

			string strSql ="select detailcode ,amount,unit from SDfoundation.dbo.foundationrationdetail where rationcode='"+rationcode.Replace("'","''")+"' and rationsort="+TheGlobalRationSort.ID;
			

			System.Data.DataTable dtRationDetail=TheModule.ExecuteDataset(System.Data.CommandType.Text ,strSql).Tables[0];

			return dtRationDetail;
		}

		/// <summary>
		/// Returns gljcode, changecode and number for one change way in the current ration sort;
		/// AfterEdit builds MainChange from these rows.
		/// </summary>
		public System.Data.DataTable GetChangeDetail(int changeWayID)
		{
			string rationcode = TheGrid.UserData.ToString();
			string strSql ="select gljcode,changecode,number from SDfoundation.dbo.rationchangedetail where changewayid="+changeWayID+" and rationsort="+TheGlobalRationSort.ID ;
			

			System.Data.DataTable dtRationDetail=TheModule.ExecuteDataset(System.Data.CommandType.Text ,strSql).Tables[0];

			return dtRationDetail;
		}
		public string getUpdateStr(int RationID,int changeWayID)
		{
			string updateString ="";

			return updateString;
		}
		/// <summary>
		/// Builds UPDATE statements on ProjRationDetail for one change way from arrays shaped like
		/// a MainChange entry. isfirst chooses between overwriting ChangeFormula and appending to
		/// it. Every statement names its ration with the literal token _BBB_ and ends with '|', so
		/// the result is a '|'-separated list of statements.
		/// </summary>
		public string getUpdateStrHS(string RationID_str,int changeWayID,string[] strGljcode,double[] DblNumber,string[] changeCode,bool isfirst)
		{
			string updateString ="";

			// Also used as the labour base: the '+'/'-' branches for "Manul" split a quantity over
			// the rows of this table.
			System.Data.DataTable dtRationDetail = GetRationDetail();

			// The escaped copies replace the parameters; the caller's arrays are not changed, and
			// the marker values "All", "#", "Manul" and the others hold no quotes, so the
			// comparisons below still match.
			strGljcode = EscapeQuotes(strGljcode);
			changeCode = EscapeQuotes(changeCode);
			
			// A ration with no detail rows yields an empty string, whatever the arrays hold.
			if(dtRationDetail.Rows.Count<=0 )
				return "";

			/*修改考虑系数*/
			bool istrueall =false;
			// Index of the first "All" gljcode; a later "All" is ignored.
			int alli=-1;
			for(int i =0 ;i < strGljcode.Length;i ++ )
			{
				if(strGljcode[i].Equals("All"))
				{
					istrueall =true;
					alli = i;
					break;
				}
			}

			// Index of the first "#" operator; that entry carries an item replacement rather than
			// a formula.
			bool istruewith =false;
			int searchi = -1;
			for(int i =0 ;i < changeCode.Length; i ++)
			{
				if(changeCode[i].Equals("#"))
				{
					istruewith =true;
					searchi = i;
					break;
				}
			}
			// "All" takes priority: one statement covers every non-'%' item of the ration, and all
			// other array entries are ignored.
			if(istrueall)
			{
				// The quantity is rounded to 3 places before concatenation, so 1.23456 with "*"
				// gives "*1.235".
				string strchangecode = changeCode[alli] + Math.Round(DblNumber[alli],3);  //需要修改的考虑系数

					
				// An "All" entry whose operator is "#" produces no statements at all.
				if(changeCode[alli].Equals("#"))
					return "";

				if(isfirst)
					updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and rationID=_BBB_|"; 
				else
					updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula + '"+strchangecode+"' where unit<>'%' and rationID=_BBB_|"; 
			}
			else
			{
				// Replacement branch: the formulas of the other entries are written first, then
				// the item named in the "#" entry is renamed.
				if(istruewith)
				{
					// The "#" entry's gljcode is split as old#new, so it must contain a '#';
					// strChange[0] is the code replaced and strChange[1] the new code.
					string[] strChange= strGljcode[searchi].Split(new char[]{'#'});
					for(int m =0 ; m< changeCode.Length ; m++)
					{
						if(m == searchi)
							continue;

						// Built for every entry, but only the '*', '/', '+' and '-' checks below
						// use it; an entry with another operator writes nothing.
						string strchangecode = changeCode[m] + Math.Round(DblNumber[m],3);  //需要修改的考虑系数

						
						// Multiplicative operators: "Manul", "Material" and "Machine" select items
						// by gljsort 1, 2 and 4; a code beginning with D selects by machine tree
						// prefix; any other value is matched as one gljcode. Appending here simply
						// adds the new term at the end.
						if((changeCode[m].Equals("*") || changeCode[m].Equals("/" )))
						{
							if(strGljcode[m].Equals("Manul"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljsort=1 and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula + '"+strchangecode+"' where unit<>'%' and gljsort=1 and  rationID=_BBB_|"; 

							}
							else if(strGljcode[m].Equals("Material"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljsort=2 and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula +'"+strchangecode+"' where unit<>'%' and gljsort=2 and  rationID=_BBB_|"; 
							}
							else if(strGljcode[m].Equals("Machine"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljsort=4 and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula +'"+strchangecode+"' where unit<>'%' and gljsort=4 and  rationID=_BBB_|"; 
							}
							else if(strGljcode[m].Trim().ToUpper().StartsWith("D"))
							{
								// Drops the leading D; the rest is compared with the start of
								// PriceMachineSort treecode, so "D12" covers every machine whose
								// tree code starts with "12".
								string stryy = strGljcode[m].Trim();
								stryy = stryy.Substring(1);
								stryy ="(SELECT [GljCode] FROM PriceMachine WHERE  [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] IN (SELECT [treecode] FROM [dbo].PriceMachineSort  WHERE LEFT([treecode], Len('"+stryy+"')) ='"+stryy+"')))";

								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula +'"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
							}
							else
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and  gljcode = '"+strGljcode[m]+"' and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula +'"+strchangecode+"' where unit<>'%' and  gljcode = '"+strGljcode[m]+"' and  rationID=_BBB_|"; 
							}


						}
						// Additive operators use the same targets as above, except that "Manul"
						// distributes the quantity over the ration's labour rows.
						if((changeCode[m].Equals("+") || changeCode[m].Equals("-")))
						{
							if(strGljcode[m].Equals("Manul"))
							{
								// Total amount of detail rows whose code starts with A and whose
								// unit is not '%'; a total that is effectively zero produces no
								// labour statements.
								decimal tempmanul =this.getmanul(dtRationDetail);
								if(System.Math.Abs(tempmanul)>(decimal)0.00001)
								{
									for(int n = 0 ; n < dtRationDetail.Rows.Count ; n++)
									{
										if(!dtRationDetail.Rows[n]["detailcode"].ToString().Trim().ToUpper().StartsWith("A") )
											continue;
										if( dtRationDetail.Rows[n]["unit"].ToString().Trim().Equals("%"))
											continue;
										// Share of this row in that total: amounts 3 and 1 give
										// shares 0.75 and 0.25. The amount column must come back
										// as decimal, because the unboxing cast fails on any other
										// type.
										decimal decResult =(decimal)dtRationDetail.Rows[n]["amount"]/tempmanul;
										string strDe ="";
										strDe = changeCode[m] + Math.Round( CommonCSharp.Function.Multi(DblNumber[m],decResult) ,3);

										// When the ration lists item c101001 with a nonzero
										// amount, the term gets "*amount/100" appended. Both
										// helpers query the database, and they run once per labour
										// row.
										if(this.haveHNTc101001())
										{
											decimal CHNT =this.numberCHNT();
											if (System.Math.Abs(CHNT) >(decimal) 0.00001)
											{
												strDe =changeCode[m] +Math.Round(CommonCSharp.Function.Multi(DblNumber[m],decResult),3)+"*"+CHNT+"/100";
											}

										}


										// Each labour row is targeted by its own detail code,
										// escaped again because it comes from the database rather
										// than from the escaped arrays.
										if(isfirst)
											updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strDe+"' where gljcode = '"+EscapeQuotes(dtRationDetail.Rows[n]["detailcode"].ToString())+"' and  rationID=_BBB_|";
										else
											updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula + '"+strDe+"' where gljcode = '"+EscapeQuotes(dtRationDetail.Rows[n]["detailcode"].ToString())+"' and  rationID=_BBB_|";
										
										
									}
								}
							}
							else if(strGljcode[m].Equals("Material"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where gljsort=2 and unit<>'%' and rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula+ '"+strchangecode+"' where gljsort=2 and unit<>'%' and rationID=_BBB_|"; 
							}
							else if(strGljcode[m].Equals("Machine"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where gljsort=4 and unit<>'%' and rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula+ '"+strchangecode+"' where gljsort=4 and unit<>'%' and rationID=_BBB_|"; 
							}
							else if(strGljcode[m].Trim().ToUpper().StartsWith("D"))
							{
								string stryy = strGljcode[m].Trim();
								stryy = stryy.Substring(1);
								stryy ="(SELECT [GljCode] FROM PriceMachine WHERE  [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] IN (SELECT [treecode] FROM [dbo].PriceMachineSort  WHERE LEFT([treecode], Len('"+stryy+"')) ='"+stryy+"')))";
								
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula +'"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
							}
							else
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode = '"+strGljcode[m]+"' and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula +'"+strchangecode+"' where unit<>'%' and  gljcode = '"+strGljcode[m]+"' and  rationID=_BBB_|"; 
							}
						}
					}

					// Written after all formula statements, so those statements still match the
					// old code.
					updateString = updateString +" UPDATE DBO.ProjRationDetail set gljcode ='"+strChange[1]+"' where gljcode='"+strChange[0]+"' AND  rationID=_BBB_|";
				}
				else
				{
					// Plain branch: every entry, including an "All" entry never reached here, is
					// processed in order.
					for(int j =0 ; j < changeCode.Length; j ++)
					{
						string strchangecode = changeCode[j] + Math.Round(DblNumber[j],3);  //需要修改的考虑系数

						
						if((changeCode[j].Equals("*") || changeCode[j].Equals("/" )))
						{
							if(strGljcode[j].Equals("Manul"))
							{
								// Appending a '*' or '/' to a formula that begins with '+' or '-'
								// puts the new term on both sides. Example: formula "+2" and new
								// term "*1.1" give "*1.1+2*1.1"; any other formula just gets the
								// term added at the end.
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljsort=1 and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=  case left(ChangeFormula,1) when '+' then  '"+strchangecode +"'+ ChangeFormula + '"+strchangecode+"' when '-'  then  '"+strchangecode +"'+ ChangeFormula + '" + strchangecode +"' else ChangeFormula +'"+strchangecode +"' end where unit<>'%' and gljsort=1 and  rationID=_BBB_|"; 

							}
							else if(strGljcode[j].Equals("Material"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljsort=2 and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=  case left(ChangeFormula,1) when '+' then  '"+strchangecode +"'+ ChangeFormula + '"+strchangecode+"' when '-'  then  '"+strchangecode +"'+ ChangeFormula + '" + strchangecode +"' else ChangeFormula +'"+strchangecode +"' end where unit<>'%' and gljsort=2 and  rationID=_BBB_|"; 
							}
							else if(strGljcode[j].Equals("Machine"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljsort=4 and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=  case left(ChangeFormula,1) when '+' then  '"+strchangecode +"'+ ChangeFormula + '"+strchangecode+"' when '-'  then  '"+strchangecode +"'+ ChangeFormula + '" + strchangecode +"' else ChangeFormula +'"+strchangecode +"' end where unit<>'%' and gljsort=4 and  rationID=_BBB_|"; 
							}
							else if(strGljcode[j].Trim().ToUpper().StartsWith("D"))
							{
								string stryy = strGljcode[j].Trim();
								stryy = stryy.Substring(1);
								stryy ="(SELECT [GljCode] FROM PriceMachine WHERE  [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] IN (SELECT [treecode] FROM [dbo].PriceMachineSort  WHERE LEFT([treecode], Len('"+stryy+"')) ='"+stryy+"')))";

								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=  case left(ChangeFormula,1) when '+' then  '"+strchangecode +"'+ ChangeFormula + '"+strchangecode+"' when '-'  then  '"+strchangecode +"'+ ChangeFormula + '" + strchangecode +"' else ChangeFormula +'"+strchangecode +"' end where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
							}
							else
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode = '"+strGljcode[j]+"' and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=  case left(ChangeFormula,1) when '+' then  '"+strchangecode +"'+ ChangeFormula + '"+strchangecode+"' when '-'  then  '"+strchangecode +"'+ ChangeFormula + '" + strchangecode +"' else ChangeFormula +'"+strchangecode +"' end where unit<>'%' and gljcode = '"+strGljcode[j]+"' and  rationID=_BBB_|"; 
							}


						}
						if((changeCode[j].Equals("+") || changeCode[j].Equals("-")))
						{
							// Same per-row distribution of the labour quantity as in the
							// replacement branch above.
							if(strGljcode[j].Equals("Manul"))
							{
								decimal tempmanul =this.getmanul(dtRationDetail);
								if(System.Math.Abs(tempmanul)>(decimal)0.00001)
								{
									for(int n = 0 ; n < dtRationDetail.Rows.Count ; n++)
									{
										if(!dtRationDetail.Rows[n]["detailcode"].ToString().Trim().ToUpper().StartsWith("A") )
											continue;
										if( dtRationDetail.Rows[n]["unit"].ToString().Trim().Equals("%"))
											continue;
										decimal decResult =(decimal)dtRationDetail.Rows[n]["amount"]/tempmanul;
										string strDe ="";
										strDe = changeCode[j] + Math.Round(CommonCSharp.Function.Multi(DblNumber[j],decResult),3);

										if(this.haveHNTc101001())
										{
											decimal CHNT =this.numberCHNT();
											if (System.Math.Abs(CHNT) >(decimal) 0.00001)
											{
												strDe =changeCode[j] +Math.Round(CommonCSharp.Function.Multi(DblNumber[j],decResult),3)+"*"+CHNT+"/100";
											}

										}


										if(isfirst)
											updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strDe+"' where gljcode = '"+EscapeQuotes(dtRationDetail.Rows[n]["detailcode"].ToString())+"' and  rationID=_BBB_|";
										else
											updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula + '"+strDe+"' where gljcode = '"+EscapeQuotes(dtRationDetail.Rows[n]["detailcode"].ToString())+"' and  rationID=_BBB_|";
										
										
									}
								}
							}
							else if(strGljcode[j].Equals("Material"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where gljsort=2 and unit<>'%' and rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula+ '"+strchangecode+"' where gljsort=2 and unit<>'%' and rationID=_BBB_|"; 
							}
							else if(strGljcode[j].Equals("Machine"))
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where gljsort=4 and unit<>'%' and rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula+ '"+strchangecode+"' where gljsort=4 and unit<>'%' and rationID=_BBB_|"; 
							}
							else if(strGljcode[j].Trim().ToUpper().StartsWith("D"))
							{
								string stryy = strGljcode[j].Trim();
								stryy = stryy.Substring(1);
								stryy ="(SELECT [GljCode] FROM PriceMachine WHERE  [treeid] IN (SELECT [treeid] FROM [dbo].PriceMachineSort WHERE [treecode] IN (SELECT [treecode] FROM [dbo].PriceMachineSort  WHERE LEFT([treecode], Len('"+stryy+"')) ='"+stryy+"')))";
								
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula= ChangeFormula +'"+strchangecode+"' where unit<>'%' and gljcode in "+stryy+"and  rationID=_BBB_|"; 
							}
							else
							{
								if(isfirst)
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula='"+strchangecode+"' where unit<>'%' and gljcode = '"+strGljcode[j]+"' and  rationID=_BBB_|"; 
								else
									updateString = updateString +" update DBO.ProjRationDetail  set ChangeFormula=ChangeFormula +'"+strchangecode+"' where unit<>'%' and gljcode = '"+strGljcode[j]+"' and  rationID=_BBB_|"; 
							}




						}
					}
				}


			}

			return updateString;
		}


		/// <summary>
		/// Doubles each single quote so the value can sit inside a SQL string literal; null is
		/// returned unchanged.
		/// </summary>
		private static string EscapeQuotes(string value)
		{
			return value == null ? null : value.Replace("'", "''");
		}

		/// <summary>
		/// Returns a new array of escaped values, leaving the input untouched; a null array gives
		/// null.
		/// </summary>
		private static string[] EscapeQuotes(string[] values)
		{
			if (values == null) return null;
			string[] result = new string[values.Length];
			for (int i = 0; i < values.Length; i++)
				result[i] = EscapeQuotes(values[i]);
			return result;
		}

		/// <summary>
		/// Maps each labour detail code to its share of the labour total, counting rows whose code
		/// starts with A and whose unit is not '%'. With amounts 3 and 1 the result is 0.75 and
		/// 0.25.
		/// </summary>
		public Hashtable getmanulHS(System.Data.DataTable dtRation)
		{
			Hashtable hs = new Hashtable();

			decimal dectol =0;
			for(int i = 0 ; i < dtRation.Rows.Count ; i++)
			{
				if(!dtRation.Rows[i]["detailcode"].ToString().Trim().ToUpper().StartsWith("A") )
					continue;
				if(dtRation.Rows[i]["unit"].ToString().Trim().Equals("%"))
					continue;
				// The amount column must hold decimal values, because the unboxing cast fails on
				// any other type.
				dectol =dectol +(decimal)  dtRation.Rows[i]["amount"];
			}
			// A total that is effectively zero returns null instead of dividing by it.
			if(System.Math.Abs(dectol)<=(decimal)0.00001)
				return null;
			for(int i = 0 ; i < dtRation.Rows.Count ; i++)
			{
				if(!dtRation.Rows[i]["detailcode"].ToString().Trim().ToUpper().StartsWith("A") )
					continue;
				if(dtRation.Rows[i]["unit"].ToString().Trim().Equals("%"))
					continue;
				decimal DecItem = (decimal) dtRation.Rows[i]["amount"]/dectol;
				// A detail code that appears twice makes Hashtable.Add throw.
				hs.Add(dtRation.Rows[i]["detailcode"].ToString(),DecItem);
			}

			return hs;
		}

		/// <summary>
		/// Same filter as getmanulHS, returning only the sum; getUpdateStrHS divides each labour
		/// amount by it.
		/// </summary>
		public decimal getmanul(System.Data.DataTable dtRation)
		{
			decimal dectol =0;
			for(int i = 0 ; i < dtRation.Rows.Count ; i++)
			{
				if(!dtRation.Rows[i]["detailcode"].ToString().Trim().ToUpper().StartsWith("A") )
					continue;
				if(dtRation.Rows[i]["unit"].ToString().Trim().Equals("%"))
					continue;
				dectol =dectol +(decimal)  dtRation.Rows[i]["amount"];
			}


			return dectol;
		}

		public override void OnBeforeShowGrid(BaseGrid grid)
		{
			base.OnBeforeShowGrid (grid);
		}
		/// <summary>
		/// Collects the ids of the selected change ways under every row of the parent grid. It
		/// returns them as "id|id|" with a trailing '|', or an empty string when there are no
		/// parent rows or no selected ways.
		/// </summary>
		public string getAllwayID()
		{
			BaseGrid mainGrid = this.TheGrid.ParentGrid;
			string wayIDSring ="(";
			// Without this check, an empty list would leave only "(", and removing the last
			// character would send the query "in" with nothing after it.
			if(mainGrid.Rows.Count <= mainGrid.Rows.Fixed)	return "";
			for(int i = mainGrid.Rows.Fixed ; i< mainGrid.Rows.Count ; i++)
				wayIDSring =wayIDSring+mainGrid[i , mainGrid.Cols.Fixed +(int) PrjRationChangeMainCol.CalMainID].ToString()+",";
			// Drops the trailing comma.
			wayIDSring =wayIDSring.Remove(wayIDSring.Length -1 ,1);
			wayIDSring = wayIDSring +")";
			
			string updateString="";
			//根据mainid 得到方案编码
			string str="select changewayid from sdfoundation.dbo.rationchangeway  where mainid in"+wayIDSring+" AND isselect=1";
			System.Data.DataTable dt=TheModule.ExecuteDataset (System.Data.CommandType.Text,str).Tables[0];
			if(dt.Rows.Count <1)	return "";
			for(int i = 0 ; i <dt.Rows.Count ; i++)
				updateString =updateString+dt.Rows[i][0].ToString()+"|";	
		
			return updateString;
		}

		/// <summary>
		/// Reports whether the current ration's foundation detail lists item c101001; any
		/// exception, including a null scalar, is treated as absent.
		/// </summary>
		public bool haveHNTc101001()
		{
			string strsql="select count(*) from SDfoundation.dbo.FoundationRationDetail where rationsort={0} and rationcode='{1}' and detailcode ='c101001'";
			strsql=string.Format(strsql,this.TheGlobalRationSort.ID,TheGrid.UserData.ToString().Replace("'","''"));
			try
			{
				if( int.Parse(TheModule.ExecuteScalar( System.Data.CommandType.Text,strsql).ToString()) > 0 )
					return true;
				else
					return false;
			}
			catch(Exception)
			{
				return false;

			}
		}
		/// <summary>
		/// Amount of item c101001 in the current ration. The value is converted to double and then
		/// to decimal through its string form, and any exception, including no matching row,
		/// returns 0.
		/// </summary>
		public decimal numberCHNT()
		{
			string strsql="select top 1 amount from SDfoundation.dbo.FoundationRationDetail where rationsort={0} and rationcode='{1}' and detailcode ='c101001'";
			strsql=string.Format(strsql,this.TheGlobalRationSort.ID,TheGrid.UserData.ToString().Replace("'","''"));
			try
			{
				return decimal.Parse(CommonCSharp.Function.ToDouble( TheModule.ExecuteScalar( System.Data.CommandType.Text,strsql).ToString(),0,false).ToString());
			}
			catch(Exception)
			{
				return 0;
			}
		}
	
	}
}
