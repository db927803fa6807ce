/*
 * Builds a price analysis table for a unit price, or for one ration within it, by combining cost
 * totals from stored procedures with a fee template chosen by FeeSortID. A public Gen method first
 * reads the detail rows and their output totals; FetchFee then seeds two name-keyed hashtables,
 * where fixed base costs become numbers and formula rows stay as DataRows. calcluteFee resolves
 * formula rows recursively and stores each result back into the table it was given, so later
 * lookups reuse it. CreateFetchFrmTable copies the template rows into analyseTable, and
 * SetFetchFee2analyseTable writes each resolved amount into the total column. TheModule and
 * FeeSortID must be set before a Gen method is called.
 */
using System;
using CustomFormula;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using ZalbeRex;
using ZalbeRex.BidEngine;

namespace ZalbeRex.Dialog.EngineePrice
{
	/// <summary>
	/// PriceAbalyseReport ?????????
	/// </summary>
	public class PriceAbalyseReport
	{
	
		/// <summary>
		/// Runs every query and stored procedure in this class, and no method checks it for null,
		/// so it must be assigned before a Gen call.
		/// </summary>
		public PrjModule TheModule=null;
		/// <summary>
		/// Chooses the ItemFetchFee template rows and the ItemFetchFeeSort formula; the Gen methods
		/// read this field rather than taking it as a parameter.
		/// </summary>
		public object FeeSortID = 0;
		/// <summary>
		/// Shared result: CreateAnalyseTable gives it columns, CreateFetchFrmTable adds one row per
		/// template entry, SetFetchFee2analyseTable fills total, and the Gen methods return this
		/// same object as FrmTable.
		/// </summary>
		private DataTable analyseTable = new DataTable();//??????????????；
	
		public PriceAbalyseReport()
		{
		}
		/// <summary>
		/// Adds the twelve report columns. A second call on the same instance would add names that
		/// already exist, which the column collection rejects, so each instance serves one Gen
		/// call.
		/// </summary>
		private void CreateAnalyseTable()
		{
			DataColumn dc;
			dc = new DataColumn("ID", System.Type.GetType("System.String"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("TreeCode", System.Type.GetType("System.String"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("UserCode", System.Type.GetType("System.String"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("name", System.Type.GetType("System.String"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("calBase",System.Type.GetType("System.String"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("unit",System.Type.GetType("System.String"),"");
			analyseTable.Columns.Add(dc);
			// amount receives the template's Fee rate and total the resolved amount; price, Custom
			// and GljSort are never assigned in this class.
			dc = new DataColumn("amount",System.Type.GetType("System.Decimal"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("price",System.Type.GetType("System.Decimal"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("total",System.Type.GetType("System.Decimal"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("Custom",System.Type.GetType("System.Int32"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("GljSort",System.Type.GetType("System.Int32"),"");
			analyseTable.Columns.Add(dc);
			dc = new DataColumn("isShow",System.Type.GetType("System.Boolean"),"");
			analyseTable.Columns.Add(dc);
		}
	
		//????????；
		private void CreateFetchFrmTable(string[] feeNames,Hashtable fee)
		{
			// TreeID is multiplied by 10000 only in this query, so ID differs from the raw TreeID
			// that FetchFee reads. Both queries order by TreeCode, so rows come in the same order
			// as feeNames.
			string sql="select Name,Unit,CalBase,Fee,TreeID*10000 as TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode ";
			SqlParameter[] feeSortParm = new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) };
			DataSet ds = TheModule.ExecuteDataset(CommandType.Text,sql,feeSortParm);
			DataTable tmpTable=ds.Tables[0];
			for(int i=0;i<tmpTable.Rows.Count;i++)
			{
				DataRow dr = analyseTable.NewRow();
				// Columns are read by position through FetchFeeCols, so those indexes must follow
				// this select list's order.
				dr["ID"] = tmpTable.Rows[i][FetchFeeCols.TreeID];
				dr["TreeCode"] = tmpTable.Rows[i][FetchFeeCols.TreeCode];
				dr["UserCode"] = tmpTable.Rows[i][FetchFeeCols.UserCode];
				dr["name"] = tmpTable.Rows[i][FetchFeeCols.Name];
				dr["calBase"] = tmpTable.Rows[i][FetchFeeCols.CalBase];
				dr["unit"] = tmpTable.Rows[i][FetchFeeCols.Unit];
				dr["amount"] = tmpTable.Rows[i][FetchFeeCols.Fee];
				dr["isShow"] = tmpTable.Rows[i][FetchFeeCols.IsShow];
				analyseTable.Rows.Add(dr);
			}
		}

		//????????；
		private double calcluteFee(string feeName, Hashtable fee)
		{
			try
			{
				// A double is either a base cost set by FetchFee or a result memoized by an
				// earlier call, and is returned as is.
				if(fee[feeName] is double)return (double)fee[feeName];
				// A missing name yields null here and ends in the catch with 0; an entry of any
				// other type fails this cast and gives 0 the same way.
				DataRow dr =(DataRow)fee[feeName];
				
				if(dr==null)throw new Exception("取费 公式 错误");
				if(dr["CalBase"] == null)throw new Exception("取费 基础 错误");
				string feeExpr = dr["CalBase"].ToString();
				if(feeExpr.Trim().Length<=0)throw new Exception("取费 基础 错误");
		
				
				
				// Splits the CalBase expression into term names, each of which is looked up in the
				// same table, so resolution recurses down to the base costs. A formula that leads
				// back to its own name never returns, because an entry is replaced by its number
				// only after all its terms are done.
				FormulaParser fm = new FormulaParser();
				string[] terms = fm.SetFormula(feeExpr);
				if (terms == null) 
					throw new Exception("取费 公式 错误 ");

				double[] f1 = new double[terms.Length];
				for (int idx =0;idx < terms.Length; idx++) 
				{
					// Fee is a percentage applied to each term before combining: with Fee 15 and
					// terms worth 200 and 100, f1 holds 30 and 15, and GetResult then combines
					// them as the parsed formula says.
					double tmp_fee = double.Parse(dr["fee"].ToString()) / 100;
					f1[idx] = calcluteFee(terms[idx], fee) * tmp_fee;
				}
				// Replaces the DataRow with its number, so each entry is evaluated once and every
				// later caller sharing this table sees the result.
				fee[feeName] = fm.GetResult(f1);
				return (double)fee[feeName];
			}
			catch(Exception)
			{
				// Any failure, such as a Fee that does not parse or a bad formula, gives 0 and
				// leaves the DataRow in place; a formula that used this entry as a term still
				// completes, with 0 for that term.
				return 0;
			}
		}
		//???????????等？类型；
		private void FetchFee(object FeeSortID,double DiffPrice,double manualConst,double materialConst,double machineConst,double OtherTotalConst,double NotFeeMaterialConst,double SemiFee,double OtherConstantFees,double GYSMulityFeeManual,double GYSMulityFeeMaterial,double GYSMulityFeeMachine,double GYSMulityFeeOther,double GysMulitFeesSemi,double GysMulitFeesPriceDiff,ref string[] feeNames,ref Hashtable fee,ref Hashtable feeGys,ref string GYSMulityFeeName,ref Hashtable GljType,double MasterGivefee)
		{
			//从数据库中取出费用项；
			string sql="select Name,Unit,CalBase,Fee,TreeID,TreeCode,UserCode,IsShow from dbo.ItemFetchFee where FeeSortID=@FeeSortID order by TreeCode";
			SqlParameter[] feeSortParm = new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) };
			DataSet ds = TheModule.ExecuteDataset(CommandType.Text,sql,feeSortParm);
			DataTable tmpTable=ds.Tables[0];
			// All four output collections, including the caller's GljType, are replaced with fresh
			// ones. Names repeated in the template share one hashtable entry, the later row
			// winning, while feeNames keeps both.
			feeNames = new string[tmpTable.Rows.Count];						//定义摘要数组；
			fee = new Hashtable();
			feeGys = new Hashtable();
			GljType = new Hashtable();
			for(int i=0;i<tmpTable.Rows.Count;i++)
			{  
				// CalBase decides the row's kind: each fixed token maps to one procedure total in
				// fee, a GLJ type code in GljType and its GYS share in feeGys. For example, a row
				// based on {人工费} with manualConst 1200 gets 1200 in fee and GYSMulityFeeManual in
				// feeGys.
				string itmp=tmpTable.Rows[i]["CalBase"].ToString().Trim();
				string ss=tmpTable.Rows[i]["Name"].ToString();
				feeNames[i] = ss;
				if(itmp.Equals("{人工费}".Trim()))
				{
					fee[feeNames[i]] = manualConst;					//计算扩大系数
					GljType[ss]=((int)GLJTypeEnum.Manual).ToString();
					feeGys[feeNames[i]] = GYSMulityFeeManual;
					continue;
				}
				else if(itmp.Equals("{材料费}".Trim()))
				{
					fee[feeNames[i]] = materialConst;					//计算扩大系数；
					GljType[ss]=((int)GLJTypeEnum.Material).ToString();
					feeGys[feeNames[i]] = GYSMulityFeeMaterial;

					continue;
				}
				else if(itmp.Equals("{机械使用费}".Trim()))
				{
					fee[feeNames[i]] = machineConst;						//计算扩大系数；
					GljType[ss]=((int)GLJTypeEnum.Machine).ToString();
					feeGys[feeNames[i]] = GYSMulityFeeMachine;

					continue;
				}
				else if(itmp.Equals("{价差}".Trim()))
				{
					fee[feeNames[i]] = DiffPrice;							//计算扩大系数；
					// The price-difference row gets no type code, unlike the other base rows.
					GljType[ss]=("");
					feeGys[feeNames[i]] = GysMulitFeesPriceDiff;

					continue;
				}
				else if(itmp.Equals("{其它费用}".Trim()))
				{
					fee[feeNames[i]] = OtherTotalConst;					//计算扩大系数；
					GljType[ss]=((int)GLJTypeEnum.Other).ToString();
					feeGys[feeNames[i]] = GYSMulityFeeOther;

					continue;
				}
				else if(itmp.Equals("{未计价装置性材料费}".Trim()))
				{
					fee[feeNames[i]] = NotFeeMaterialConst;				//计算扩大系数；
					GljType[ss]=((int)GLJTypeEnum.NotAvail).ToString();
					// This row, like the constant, enlargement and owner-supplied rows, puts 0
					// into feeGys, so it adds nothing when formulas are resolved over feeGys.
					feeGys[feeNames[i]] = 0d;

					continue;
				}
				else if(itmp.Equals("{中间单价}".Trim()))
				{
					fee[feeNames[i]] = SemiFee;							//计算扩大系数；
					GljType[ss]=((int)GLJTypeEnum.Middle).ToString();
					feeGys[feeNames[i]] = GysMulitFeesSemi;
					continue;
				}
				else if(itmp.Equals("{其他常数费用}".Trim()))
				{
					fee[feeNames[i]] = OtherConstantFees;					//计算扩大系数；
					GljType[ss]=((int)GLJTypeEnum.Constant).ToString();
					feeGys[feeNames[i]] = 0d;
					continue;
				}
					//估算扩大
				else if(itmp.Equals("{估算扩大}".Trim()))
				{
					// Provisional value, the six GYS shares summed; the Gen methods overwrite it
					// through the name recorded below. If several rows carry this base, only the
					// last name is kept.
					fee[feeNames[i]] = GYSMulityFeeManual+GYSMulityFeeMaterial+GYSMulityFeeMachine
						+GYSMulityFeeOther+GysMulitFeesSemi+GysMulitFeesPriceDiff;
					GljType[ss]=((int)GLJTypeEnum.GYSMulityFee).ToString();
					feeGys[feeNames[i]] = 0d;
					GYSMulityFeeName = feeNames[i];
					continue;
				}
				else if(itmp.Equals("{甲供材料原价}".Trim()))
				{
					fee[feeNames[i]] = MasterGivefee;			
					GljType[ss]=((int)GLJTypeEnum.MasterGive).ToString();
					feeGys[feeNames[i]] = 0d;
					continue;
				}
				else
				{
					// Formula rows keep their DataRow in both tables, to be resolved later by
					// calcluteFee against either set of base values.
					fee[feeNames[i]] = tmpTable.Rows[i];					//计算扩大系数；
					GljType[ss]="";
					feeGys[feeNames[i]] =tmpTable.Rows[i];					//计算扩大系数；
					continue;
				}
			}
		}

		//从数据库中取出人工、材料、机械数据；
		private DataTable GetRationDetailPrice(string sqlText,object PriceID,object RationID,ref Hashtable outPars )
		{
			SqlParameter par1 = new SqlParameter("@PriceId", SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,PriceID);
			SqlParameter par2 = new SqlParameter("@RationId", SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,RationID);
			// Output parameters are sent with no value. The procedure must fill each with a
			// non-null value, because callers parse their text and the text of DBNull does not
			// parse as a number.
			SqlParameter par3 = new SqlParameter("@DiffPrice", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par4 = new SqlParameter("@ManualTotal", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par5 = new SqlParameter("@MaterialTotal", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par6 = new SqlParameter("@MachineTotal", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par7 = new SqlParameter("@OtherTotal", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par8 = new SqlParameter("@NotFeeMaterial", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par9 = new SqlParameter("@SemiFee", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par10 = new SqlParameter("@OtherConstantFees", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par11 = new SqlParameter("@GysMulitFeesManual", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par12 = new SqlParameter("@GysMulitFeesMaterial", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par13 = new SqlParameter("@GysMulitFeesMachine", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par14 = new SqlParameter("@GysMulitFeesOther", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par15 = new SqlParameter("@GysMulitFeesSemi", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);
			SqlParameter par16 = new SqlParameter("@GysMulitFeesPriceDiff", SqlDbType.Decimal,18,ParameterDirection.Output,true,0, 4,"",DataRowVersion.Proposed,null);

			
			SqlParameter[] parm=null;
			// Without a ration ID, @RationId is left out entirely, so the same method serves a
			// procedure that takes only @PriceId.
			if(RationID == null)
			{
				parm=new SqlParameter[]
					  {
						  par1,
						  par3,
						  par4,
						  par5,
						  par6,
						  par7,
						  par8,
						  par9,
						  par10,
						  par11,
						  par12,
						  par13,
						  par14,
						  par15,
						  par16
					  };
			}
			else
			{
				parm=new SqlParameter[]
					  {
						  par1,
						  par2,
						  par3,
						  par4,
						  par5,
						  par6,
						  par7,
						  par8,
						  par9,
						  par10,
						  par11,
						  par12,
						  par13,
						  par14,
						  par15,
						  par16
					  };
			}
			DataSet dsData= TheModule.ExecuteDataset(CommandType.StoredProcedure,sqlText,parm);
			// Output values are read only after ExecuteDataset has consumed the result sets, which
			// is when SQL Server makes them available.
			outPars["DiffPrice"]=par3.Value;
			outPars["ManualTotal"] = par4.Value;
			outPars["MaterialTotal"] = par5.Value;
			outPars["MachineTotal"] = par6.Value;
			outPars["OtherTotal"] = par7.Value;
			outPars["NotFeeMaterial"] = par8.Value;
			outPars["SemiFee"]= par9.Value;
			outPars["OtherConstantFees"] = par10.Value;
			outPars["GysMulitFeesManual"] = par11.Value;
			outPars["GysMulitFeesMaterial"] = par12.Value;
			outPars["GysMulitFeesMachine"] = par13.Value;
			outPars["GysMulitFeesOther"] = par14.Value;
			outPars["GysMulitFeesSemi"] = par15.Value;
			outPars["GysMulitFeesPriceDiff"] = par16.Value;
			// The first result set holds the detail rows returned to the caller as _detailTable.
			return dsData.Tables[0];;
		}
		//????????；
		private void SetFetchFee2analyseTable(Hashtable fee)
		{
			// Rows are matched by name, so analyse rows sharing a name all get the same total.
			foreach (DataRow dr in analyseTable.Rows) 
			{
				string name = dr["name"].ToString();
				// Rows whose name has no entry get null, and rows still holding a DataRow because
				// evaluation failed get 0, as calcluteFee returns on failure.
				object val = fee[name];
				dr["total"] = (val is DataRow) ? 0d : val;
			}
		}

		//生成工序汇总的价格分析；
		//PriceID:工序ID;
		//RationID:定额ID;
		//_detailTable:用于实现其他功能的费用表；
		//GljType: 管理类型对象的HASH表；
		public void GenPriceReportTableSubPrice(object PriceID,object RationID,ref DataTable FrmTable,ref DataTable _detailTable,ref  Hashtable GljType)
		{
			// Must run first, because the later steps add rows that use these columns.
			CreateAnalyseTable();
			Hashtable outPars=new Hashtable();

			// One call returns both the ration's detail rows and its cost totals; the totals
			// become FetchFee's base values.
			_detailTable=GetRationDetailPrice("GS_ProjRationDetail_SelectRationDetail",
				PriceID,RationID,ref outPars);
			double manualConst = double.Parse( outPars["ManualTotal"].ToString());
			double materialConst = double.Parse(outPars["MaterialTotal"].ToString());
			double machineConst = double.Parse(outPars["MachineTotal"].ToString());
			double OtherTotalConst = double.Parse(outPars["OtherTotal"].ToString());
			double NotFeeMaterialConst = double.Parse(outPars["NotFeeMaterial"].ToString());
			double DiffPrice = double.Parse(outPars["DiffPrice"].ToString());
			double SemiFee = double.Parse(outPars["SemiFee"].ToString());
			double OtherConstantFees = double.Parse(outPars["OtherConstantFees"].ToString());			
			double GYSMulityFeeManual = double.Parse(outPars["GysMulitFeesManual"].ToString());
			double GYSMulityFeeMaterial = double.Parse(outPars["GysMulitFeesMaterial"].ToString());
			double GYSMulityFeeMachine = double.Parse(outPars["GysMulitFeesMachine"].ToString());
			double GYSMulityFeeOther = double.Parse(outPars["GysMulitFeesOther"].ToString());
			double GysMulitFeesSemi = double.Parse(outPars["GysMulitFeesSemi"].ToString());
			double GysMulitFeesPriceDiff = double.Parse(outPars["GysMulitFeesPriceDiff"].ToString());
			string [] feeNames = null;

			Hashtable fee = null;
			Hashtable feeGys = null;
			string GYSMulityFeeName = "";

			// UNION drops duplicate rows, so two rows come back only when a flagged material code
			// exists, a fee row with the owner-supplied base exists, and their codes differ; equal
			// codes give one row and MasterGiveFee 0.
			string sql_MASTERGIVE2016 = "select top 1 gljcode from dbo.PriceMaterial where mastergive2016=1 "
				+ "union select top 1 UserCode   from dbo.ItemFetchFee where CalBase='{甲供材料原价}'";
			DataTable dt_MASTERGIVE2016 = TheModule.ExecuteDataset(CommandType.Text,sql_MASTERGIVE2016).Tables[0];

			double  MasterGiveFee;
			//添加判断：如果是甲供材且是按照 =信息价*（1+稅率）的方式计算的话，所有的甲供材费用都为0
			if(dt_MASTERGIVE2016.Rows.Count == 2)//如果有这个措施，去查询下计算公式
			{
				string sql_Formula = "select ItemName from PriceMaterialCalFormula order by SmallOrder";
				DataTable dt_Formula = TheModule.ExecuteDataset(CommandType.Text,sql_Formula).Tables[0];

				// The first matching formula item chooses the query; in each branch the fee is
				// taken from the first cell of the second result table.
				if(dt_Formula.Select("ItemName ='原价'").Length >= 1)//原价
				{
					// The resource SQL takes PriceID and RationID as format placeholders.
					string sqlComputeDiff = string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiffRation_YJ"],PriceID,RationID);
					DataSet ds = TheModule.ExecuteDataset(CommandType.Text,sqlComputeDiff);	


					MasterGiveFee = CommonCSharp.Function.ToDouble(ds.Tables[1].Rows[0][0],0);//第一行第一列
				}
				else if (dt_Formula.Select("ItemName ='材料原价'").Length >= 1)//材料原价
				{
					string sqlComputeDiff = string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiffRation_CLYJ"],PriceID,RationID);
					DataSet ds = TheModule.ExecuteDataset(CommandType.Text,sqlComputeDiff);	
					MasterGiveFee = CommonCSharp.Function.ToDouble(ds.Tables[1].Rows[0][0],0);//第一行第一列
				}
				else
				{
					SqlParameter par1 = new SqlParameter("@PriceId", SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,PriceID);
					SqlParameter par2 = new SqlParameter("@RationId", SqlDbType.Int,9,ParameterDirection.Input,false,0,0,"",System.Data.DataRowVersion.Proposed,RationID);

					SqlParameter[] parm = new SqlParameter[2] { par1, par2 };

					// When neither item is configured, the ration-level procedure receives both
					// IDs as typed parameters.
					DataSet ds = TheModule.ExecuteDataset(CommandType.StoredProcedure,"PR_Report_PricefeeDiff_Ration",parm);					

					MasterGiveFee = CommonCSharp.Function.ToDouble(ds.Tables[1].Rows[0][0],0);//第一行第一列
				}
			}
			else
			{
				MasterGiveFee = 0;
			}

			//从数据库中取出措施费取费表；
			FetchFee(FeeSortID,DiffPrice,manualConst,materialConst,machineConst,OtherTotalConst,
				NotFeeMaterialConst,SemiFee, OtherConstantFees,
				GYSMulityFeeManual, GYSMulityFeeMaterial,
				GYSMulityFeeMachine,GYSMulityFeeOther,
				GysMulitFeesSemi,GysMulitFeesPriceDiff,
				ref feeNames,ref fee,ref feeGys,ref GYSMulityFeeName,ref GljType,
				MasterGiveFee);

			// Adds a one-row pseudo fee whose CalBase is the fee sort's CalFormula and whose Fee
			// is 100, a rate of 1, so the formula's terms count at full value. With no sort row
			// for FeeSortID, Rows[0] throws.
			string sqlPriceValue ="select '@#$!单价%^&*' AS Name, '' AS Unit, CalFormula AS CalBase,100 as Fee from ItemFetchFeeSort where FeeSortID=@FeeSortID";
			SqlParameter[] feeSortParm = new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) };

			DataSet ds1 = TheModule.ExecuteDataset(CommandType.Text,sqlPriceValue,feeSortParm);
			// Stored under the same key in both tables; the copy in fee is resolved only if some
			// template formula names it, since the loop below goes through feeNames alone.
			fee[ds1.Tables[0].Rows[0]["Name"]]=ds1.Tables[0].Rows[0];
			feeGys[ds1.Tables[0].Rows[0]["Name"]]=ds1.Tables[0].Rows[0];
			// Resolved over feeGys, so base terms take their GYS shares and intermediate results
			// are memoized in feeGys, not in fee.
			double beforeFee = calcluteFee(ds1.Tables[0].Rows[0]["Name"].ToString(), feeGys);
			// Set before the loop below, so formulas that reference the enlargement row use this
			// value instead of the provisional sum.
			fee[GYSMulityFeeName] = beforeFee;

			//动态生成witem单元中显示的提取费的表；
			CreateFetchFrmTable(feeNames, fee);

			// Resolves every template name. Results are memoized in fee, so the order only decides
			// which call does the work.
			for (int i = 0; i < feeNames.Length; i++)
			{
				calcluteFee(feeNames[i], fee);
			}
			SetFetchFee2analyseTable(fee);
			// Hands out the field itself rather than a copy.
			FrmTable = analyseTable;

		}

	
		public void GenPriceReportTable(object PriceID,ref DataTable FrmTable,ref DataTable _detailTable,ref Hashtable GljType)
		{
			CreateAnalyseTable();			
			Hashtable outPars=new Hashtable();

			_detailTable=GetRationDetailPrice("GS_ProjRationDetail_SelectPriceDetail",
				PriceID,null,ref outPars);
			double manualConst = double.Parse( outPars["ManualTotal"].ToString());
			double materialConst = double.Parse(outPars["MaterialTotal"].ToString());
			double machineConst = double.Parse(outPars["MachineTotal"].ToString());
			double OtherTotalConst = double.Parse(outPars["OtherTotal"].ToString());
			double NotFeeMaterialConst = double.Parse(outPars["NotFeeMaterial"].ToString());
			double DiffPrice = double.Parse(outPars["DiffPrice"].ToString());
			double SemiFee = double.Parse(outPars["SemiFee"].ToString());
			double OtherConstantFees = double.Parse(outPars["OtherConstantFees"].ToString());			
			double GYSMulityFeeManual = double.Parse(outPars["GysMulitFeesManual"].ToString());
			double GYSMulityFeeMaterial = double.Parse(outPars["GysMulitFeesMaterial"].ToString());
			double GYSMulityFeeMachine = double.Parse(outPars["GysMulitFeesMachine"].ToString());
			double GYSMulityFeeOther = double.Parse(outPars["GysMulitFeesOther"].ToString());
			double GysMulitFeesSemi = double.Parse(outPars["GysMulitFeesSemi"].ToString());
			double GysMulitFeesPriceDiff = double.Parse(outPars["GysMulitFeesPriceDiff"].ToString());
			string [] feeNames = null;

			Hashtable fee = null;
			Hashtable feeGys = null;
			string GYSMulityFeeName = "";

			// The same UNION test as in the ration variant: only two distinct codes turn on the
			// owner-supplied fee calculation.
			string sql_MASTERGIVE2016 = "select top 1 gljcode from dbo.PriceMaterial where mastergive2016=1 "
				+" union select top 1 UserCode   from dbo.ItemFetchFee where CalBase='{甲供材料原价}'";
			DataTable dt_MASTERGIVE2016 = TheModule.ExecuteDataset(CommandType.Text,sql_MASTERGIVE2016).Tables[0];

			double  MasterGiveFee;
			//添加判断：如果是甲供材且是按照 =信息价*（1+稅率）的方式计算的话，所有的甲供材费用都为0
			if(dt_MASTERGIVE2016.Rows.Count == 2)//如果有这个措施，去查询下计算公式
			{
				string sql_Formula = "select ItemName from PriceMaterialCalFormula order by SmallOrder";
				DataTable dt_Formula = TheModule.ExecuteDataset(CommandType.Text,sql_Formula).Tables[0];

				if(dt_Formula.Select("ItemName ='原价'").Length >= 1)//原价
				{
					string sqlComputeDiff = string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiff_YJ"],PriceID);
					DataSet ds = TheModule.ExecuteDataset(CommandType.Text,sqlComputeDiff);	


					MasterGiveFee = CommonCSharp.Function.ToDouble(ds.Tables[1].Rows[0][0],0);//第一行第一列
				}
				else if (dt_Formula.Select("ItemName ='材料原价'").Length >= 1)//材料原价
				{
					string sqlComputeDiff = string.Format(VbLibrary.Resource.Items["20160716_PR_Report_PricefeeDiff_CLYJ"],PriceID);
					DataSet ds = TheModule.ExecuteDataset(CommandType.Text,sqlComputeDiff);	
					MasterGiveFee = CommonCSharp.Function.ToDouble(ds.Tables[1].Rows[0][0],0);//第一行第一列
				}
				else
				{
					SqlParameter[] priceParm = new SqlParameter[] { new SqlParameter("@PriceId", PriceID) };
					DataSet ds1 = TheModule.ExecuteDataset(CommandType.Text,"PR_Report_PricefeeDiff @PriceId",priceParm);
					MasterGiveFee = CommonCSharp.Function.ToDouble(ds1.Tables[1].Rows[0][0],0);//第一行第一列
				}
			}
			else
			{
				MasterGiveFee = 0;
			}

			//从数据库中取出措施费取费表；
			FetchFee(FeeSortID,DiffPrice,manualConst,materialConst,machineConst,OtherTotalConst,
				NotFeeMaterialConst,SemiFee, OtherConstantFees,
				GYSMulityFeeManual, GYSMulityFeeMaterial,
				GYSMulityFeeMachine,GYSMulityFeeOther,
				GysMulitFeesSemi,GysMulitFeesPriceDiff,
				ref feeNames,ref fee,ref feeGys,ref GYSMulityFeeName,ref GljType,
				MasterGiveFee);


			// As in the ration variant, the sort's CalFormula, evaluated over feeGys, becomes the
			// enlargement row's value before the template rows are resolved.
			string sql ="select '@#$!单价%^&*' AS Name, '' AS Unit, CalFormula AS CalBase,100 as Fee from ItemFetchFeeSort where FeeSortID=@FeeSortID";
			SqlParameter[] feeSortParm = new SqlParameter[] { new SqlParameter("@FeeSortID", FeeSortID) };

			DataSet dsPrice = TheModule.ExecuteDataset(CommandType.Text,sql,feeSortParm);
			fee[dsPrice.Tables[0].Rows[0]["Name"]]=dsPrice.Tables[0].Rows[0];
			feeGys[dsPrice.Tables[0].Rows[0]["Name"]]=dsPrice.Tables[0].Rows[0];
			double beforeFee = calcluteFee(dsPrice.Tables[0].Rows[0]["Name"].ToString(), feeGys);
			fee[GYSMulityFeeName] = beforeFee;
			CreateFetchFrmTable(feeNames, fee);

			for (int i = 0; i < feeNames.Length; i++)
			{
				calcluteFee(feeNames[i], fee);

			}
			SetFetchFee2analyseTable(fee);
			FrmTable = analyseTable;
		}

	}
}
