/*
 * Assigns a price picked in the price-list module to the selected row of this grid, turns a row's
 * calculation-base text into a number, and looks up fee rates in fixed tables. PriceSelect reads
 * the current row of TheModule.m_PrjLstPrice.TheGrid. It runs a chain of checks, then writes the
 * price, code, unit and name into TheGrid and recomputes the row totals before calling
 * StartAggrate. CalcluteCalBaseForRow fills each brace placeholder with figures from this module,
 * other modules and two database queries, then evaluates the result. The FD_, GF_ and Get*Fee
 * methods share one clamped piecewise-linear lookup over a fee given in units of 10000.
 */
using System;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using CustomFormula;
namespace ZalbeRex.PrjStepGys
{
	public partial class BasePrjStepGys:PrjDataAccess
	{
		/// <summary>
		///将计算式的结果根据公路造价员的手册 进行圆整
		/// </summary>
		private double FormatDouble(double v)
		{
			// Scaling by 10000 and then dividing by 100 equals multiplying by 100, so the value is
			// rounded to two decimals: 1.23456 becomes 12345.6, then 123.456, is rounded to 123,
			// and returns 1.23.
			v = v * 10000;
			v = v / 100;
			// Math.Round without a MidpointRounding argument uses round-half-to-even, so an exact
			// .5 at this step goes to the even neighbour.
			v = System.Math.Round(v, 0);
			v = v / 100;
			return v;
		}
		/// <summary>
		/// 套价
		/// </summary>
		public virtual void PriceSelect(Row row, int colfixed)
		{
			// Every guard here returns silently, with no message, when the grid is disabled, no
			// source row is given, or the current cell sits on a fixed row or column.
			if (!this.TheGrid.Enabled)
				return;
			if (row == null)
				return;
			if (TheGrid.Row < TheGrid.Rows.Fixed || TheGrid.Row >= TheGrid.Rows.Count || TheGrid.Col < TheGrid.Cols.Fixed || TheGrid.Col >= TheGrid.Cols.Count)
			{
				return;
			}
			// The price-list grid in m_PrjLstPrice must have a current non-fixed row as well, even
			// though the values copied below come from the row argument.
			BaseGrid theGrid = TheModule.m_PrjLstPrice.TheGrid;

			if (theGrid == null)
				return;
			if (theGrid.Row < theGrid.Rows.Fixed || theGrid.Row >= theGrid.Rows.Count)
				return;
			// The target's unit and name are read before anything is written, because the later
			// branches only fill those cells when they are empty.
			object eUnit = TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colUnit];
			object nUnit = row[colfixed + ZalbeRex.EngineePrice.PrjPriceCols.Unit];
			object eName = TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colName];

			//如果存在单位前缀 比如“100m”的时候尝试将“m”装换为数值
			string nnUnit = nUnit.ToString();
			// A unit such as "100m" yields 100, and the digits are stripped to leave "m". When the
			// result is 1, nothing is stripped, so "1m" keeps its prefix.
			double d1 = GetPreNumberUnit(nnUnit);
			if (Math.Abs(d1 - 1) >= 0.00001)
				nnUnit = nnUnit.Remove(0, d1.ToString().Length);
			Row rowE = this.TheGrid.Rows[this.TheGrid.Row];
			bool bRet = true;
			// Only the first failing check is reported. It must be a leaf, not a summary row and
			// not a drive-fee row. Percent units must match on both sides, an existing price needs
			// OK to be replaced, and the first non-fixed row is refused.
			if (!IshaveNoSon(rowE))
			{
				MessageBox.Show("父节点不能套价！", "警告！", MessageBoxButtons.OK);
				bRet = false;
			}
			else if (Issum(rowE))
			{
				MessageBox.Show("汇总节点不能套价！", "警告！", MessageBoxButtons.OK);
				bRet = false;
			}
			else if (IsDriveFee(rowE))
			{
				MessageBox.Show("运杂费列不能套价！", "警告！", MessageBoxButtons.OK);
				bRet = false;
			}
			else if (eUnit != null && nnUnit.Trim() == "%" && eUnit.ToString().Trim() != "%")
			{
				MessageBox.Show("不能在该清单项套入费率表示的单价！", "警告！", MessageBoxButtons.OK);
				bRet = false;
			}
			else if (eUnit != null && nnUnit.Trim() != "%" && eUnit.ToString().Trim() == "%")
			{
				MessageBox.Show("不能替换清单中的比例项！", "警告！", MessageBoxButtons.OK);
				bRet = false;
			}
			else if (IshaveSelectprice_HXJ(rowE) && MessageBox.Show("是否替换当前所套单价？", "提示！", MessageBoxButtons.OKCancel) == DialogResult.Cancel)
				bRet = false;
			else
			{
				// This branch also handles rows that had no price yet, so the top row is refused
				// even without the replace prompt.
				if (this.TheGrid.Row == this.TheGrid.Rows.Fixed)
				{
					MessageBox.Show("不能往最顶级节点套价格");
					bRet = false;
				}
			}
			if (bRet == false)
				return;
			// The source price is divided by the unit prefix to give a per-unit price. A price of
			// 500 with unit "100m" stores 5 per "m".
			object oPrice = CommonCSharp.Function.Div(row[colfixed + ZalbeRex.EngineePrice.PrjPriceCols.Price], (object)d1);
			TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colPriceID, true] = row[colfixed + ZalbeRex.EngineePrice.PrjPriceCols.PriceID];
			TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colPrice, true] = oPrice;
			TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colPriceCode, true] = row[colfixed + ZalbeRex.EngineePrice.PrjPriceCols.PriceCode];

			// The unit is copied from the price row only when the target has none. An existing
			// unit is kept, and it also drives the percent factor below.
			if (eUnit == null || eUnit.ToString().Trim().Length <= 0)
			{
				TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colUnit, true] = nnUnit;
			}
			if (eName == null || eName.ToString().Trim().Length <= 0)
			{
				string sN = row[colfixed + ZalbeRex.EngineePrice.PrjPriceCols.Name].ToString();
				// The name is cut before the first "[" only when "[" is not its first character.
				// "Concrete[C30]" becomes "Concrete", while "[x]abc" is kept whole.
				if (sN.IndexOf("[") > 0)
				{
					sN = sN.Substring(0, sN.IndexOf("["));
				}
				TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colName, true] = sN;
			}
			// A "%" unit on the target scales the totals by 0.01. A rate of 3 on an amount of 2000
			// gives 60 rather than 6000.
			double BS = 1;
			if (eUnit != null && eUnit.ToString().ToString().Trim() == "%")
				BS = 0.01;
			object fPrice = TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colFixturePrice];
			object Price = TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colPrice];
			object Amount = TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colAmount];
			// The total uses the freshly computed oPrice and the cell's current amount. It is then
			// divided by PriceBase, while the fixture total below is not divided.
			object Total = CommonCSharp.Function.Multi(oPrice, Amount) * BS;
			TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colTotal, true] = CommonCSharp.Function.Div(Total, this.PriceBase);
			TheGrid[TheGrid.Row, this.TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colFixtureTotal, true] = CommonCSharp.Function.Multi(fPrice, Amount) * BS;

			// Aggregation is started only after all cells of the row are written, so the totals
			// see the new price.
			StartAggrate(true);
		}
		/// <summary>
		/// Only the leading ASCII-or-Unicode digits are collected, so "12.5m" reads as 12. No
		/// digits, or a failed parse, gives the neutral divisor 1.
		/// </summary>
		private double GetPreNumberUnit(string unit)
		{
			double d = 1;
			string s = "";
			for (int i = 0; i < unit.Length; i++)
				if (char.IsDigit(unit.Substring(i, 1), 0))
					s += unit.Substring(i, 1);
				else
					break;
			if (s.Length > 0)
			{
				try
				{
					d = double.Parse(s);
				}
				catch (System.Exception)
				{

					d = 1;
				}
			}
			return d;
		}
		/// <summary>
		/// Returns true with amount set on success. Returns false with amount 0 when the
		/// calculation-base cell is blank. When anything in the substitution or evaluation throws,
		/// the result of ParseAndCalcluteCalBase for the same row and column is used instead.
		/// </summary>
		private bool CalcluteCalBaseForRow(C1.Win.C1FlexGrid.Row row, ref double amount, ref bool isPrice)
		{
			bool bRet = true;
			// The out values are reset first, so callers see 0 and false on the blank-cell early
			// return.
			amount = 0;
			isPrice = false;
			object nUnit = row[TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colUnit];
			int colAmount = TheGrid.ColFixed + ZalbeRex.PrjStepGys.PrjStepGysCols.colCalBase;
			try
			{
				double d_sb = 0, d_zb = 0, d_azf = 0;
				double d_1_zb = 0;//第一部分设备费
				string sCalbase = row[colAmount].ToString();
				if (sCalbase.Trim().Length <= 0)
				{
					return false;
				}
				// GetCurrentFoundationSbFee fills the three ref values in the order d_zb, d_azf,
				// d_sb, and the placeholders below map them by those positions.
				this.GetCurrentFoundationSbFee(row.Index, ref d_zb, ref d_azf, ref d_sb);
				d_1_zb = FoundationSetupFee_First;
				// Spaces and tabs are removed first so that placeholders and combined forms such
				// as "{建安工作量}+{设备费}" match regardless of spacing in the cell.
				sCalbase = sCalbase.Replace(" ", "").Replace("\t", "");
				// Each placeholder is replaced by the ToString text of a double. The expression
				// evaluator then parses that text, so the numbers must print in a form it accepts.
				sCalbase = sCalbase.Replace("{设备费}", d_zb.ToString());
				sCalbase = sCalbase.Replace("{建安工作量}", d_azf.ToString());
				// Replace runs in order. This combined form is searched only after "{建安工作量}" has
				// already been substituted on its own.
				sCalbase = sCalbase.Replace("{建安工作量}+{设备费}", (d_zb + d_azf).ToString());
				sCalbase = sCalbase.Replace("{第一部分建安工作量}", d_1_zb.ToString());
				sCalbase = sCalbase.Replace("{安装费}", d_sb.ToString());
				// The total adds this module's two fees to the SbFee and FoundationSetupFee of the
				// construction-and-move module.
				sCalbase = sCalbase.Replace("{投资合计}", ((d_zb + d_azf) + TheModule.m_PrjStepConstructAndMove.SbFee + TheModule.m_PrjStepConstructAndMove.FoundationSetupFee).ToString());
				sCalbase = sCalbase.Replace("{建设征地和移民安置}", (TheModule.m_PrjStepConstructAndMove.SbFee + TheModule.m_PrjStepConstructAndMove.FoundationSetupFee).ToString());
				sCalbase = sCalbase.Replace("{勘察设计费}", TheModule.m_PrjStepOtherFee.DesingFee.ToString());
				sCalbase = sCalbase.Replace("{监理费}", TheModule.m_PrjProperty.ItemJLFee.ToString());
				sCalbase = sCalbase.Replace("{设计费}", TheModule.m_PrjProperty.ItemDesignFee.ToString());
				sCalbase = sCalbase.Replace("{监理费}+{设计费}", TheModule.m_PrjProperty.ItemJLFee + TheModule.m_PrjProperty.ItemDesignFee.ToString());
				// The query sums Total plus FixtureTotal per SortID and Name for the
				// construction-and-move module's SortID, then multiplies the sum by PriceBase.
				string getPeopleMoveCost = "select sum(a.PeopleMove)*{0} from ( SELECT SortID, Name,sum(Total)+sum(FixtureTotal) as PeopleMove from [dbo].[ProjTable]  where SortID={1} and Name Like '{2}%'  group by SortID, Name) a";
				// The name filter depends on TheGlobalRationSort.ID. ID 100 and the default use a
				// Name prefix match. ID 200 instead matches the Memo text anywhere and keeps only
				// rows whose treecode is 12 characters long.
				if (TheGlobalRationSort.ID == 100)
					getPeopleMoveCost = string.Format(getPeopleMoveCost, PriceBase, TheModule.m_PrjStepConstructAndMove.SortID, "农村");
				else if (TheGlobalRationSort.ID == 200)
				{
					getPeopleMoveCost = "select sum(a.PeopleMove)*{0} from ( SELECT SortID, Name,sum(Total)+sum(FixtureTotal) as PeopleMove from [dbo].[ProjTable]  where SortID={1} and Memo Like '%{2}%' and len(treecode)=12  group by SortID, Name) a";
					getPeopleMoveCost = string.Format(getPeopleMoveCost, PriceBase, TheModule.m_PrjStepConstructAndMove.SortID, "{农村}");
				}
				else
					getPeopleMoveCost = string.Format(getPeopleMoveCost, PriceBase, TheModule.m_PrjStepConstructAndMove.SortID, "农村移民补偿");
				// Both scalar queries run for every non-blank calculation base, even when the text
				// holds neither placeholder.
				object oo = TheModule.ExecuteScalar(CommandType.Text, getPeopleMoveCost);
				double rr = CommonCSharp.Function.ToDouble(oo, 0, false);
				sCalbase = sCalbase.Replace("{农村移民补偿}", rr.ToString());
				oo = TheModule.ExecuteScalar(CommandType.Text, "Select Price from PriceManual where GljCode='A5000'");
				rr = CommonCSharp.Function.ToDouble(oo, 0, false);
				sCalbase = sCalbase.Replace("{经常费指标}", rr.ToString());
				{
					// A trailing "单价" marks the base as a unit price. isPrice is set before
					// evaluation, so it stays set even when Calclute throws and the fallback path
					// runs.
					if (sCalbase != null && sCalbase.ToString().Trim().Length > 0)
					{
						if (sCalbase.EndsWith("单价"))
							isPrice = true;
						else
							isPrice = false;
						amount = CalcluteNormalExpress.Calclute(sCalbase.ToString());
					}
				}
			}
			catch (System.Exception)
			{
				// Any exception inside the try, including the database calls and expression
				// evaluation, ends up here. The fallback's own bool becomes the return value.
				bRet = ParseAndCalcluteCalBase(row.Index, colAmount, ref amount);
			}
			return bRet;
		}
		#region 自己天津
		
	
		/// <summary>
		/// All table methods below share one scheme. AllFee is divided by 10000 and clamped to the
		/// first or last y outside the x range, and otherwise interpolated linearly between the
		/// bracketing points. For 300,000,000, xx is 30000, which lies between 23000 and 40000:
		/// 2.21 + 7000×(1.71−2.21)/17000 ≈ 2.004.
		/// </summary>
		private double FD_GetGCJSGLfee(double AllFee)
		{
			double[] x = { 23000, 40000, 80000, 150000, 230000, 300000 };
			double[] y = { 2.21, 1.71, 1.13, 0.76, 0.67, 0.6 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			// For ascending x the clamps guarantee a bracket is found. A NaN fee passes both
			// clamps and matches no segment, so index stays 0 and x[index - 1] throws
			// IndexOutOfRangeException.
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				// The bounds are inclusive, so a fee exactly on a breakpoint matches the segment
				// ending there and returns that point's y: xx = 40000 gives y[1].
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// This table uses the same x points with its own rates. A fee of 200,000,000 gives xx
		/// 20000, which is below 23000, so the result is clamped to 0.47.
		/// </summary>
		private double FD_GetGCJSJLfee(double AllFee)
		{
			double[] x = { 23000, 40000, 80000, 150000, 230000, 300000 };
			double[] y = { 0.47, 0.38, 0.25, 0.17, 0.15, 0.13 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 60000, the bracket is 40000 to 80000, giving 0.38 + 20000×(0.25−0.38)/40000 =
		/// 0.315.
		/// </summary>
		private double FD_GetXMZXfee(double AllFee)
		{
			double[] x = { 23000, 40000, 80000, 150000, 230000, 300000 };
			double[] y = { 0.65, 0.38, 0.25, 0.17, 0.13, 0.1 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 40000, exactly on the second point, the result is 0.87 + 17000×(0.5−0.87)/17000
		/// = 0.5.
		/// </summary>
		private double FD_GetXMJSPSfee(double AllFee)
		{
			double[] x = { 23000, 40000, 80000, 150000, 230000, 300000 };
			double[] y = { 0.87, 0.5, 0.31,0.2,0.15,0.12 };
			double xx = (double)(AllFee / 10000);

			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];

			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 115000, the bracket is 80000 to 150000, giving 0.44 + 35000×(0.23−0.44)/70000 =
		/// 0.335.
		/// </summary>
		private double FD_GetXMYSfee(double AllFee)
		{
			double[] x = { 23000, 40000, 80000, 150000, 230000, 300000 };
			double[] y = { 1.09, 0.75, 0.44, 0.23, 0.15, 0.12 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// This table's x range is 3000 to 40000. For xx = 4000 the result is 1.75 +
		/// 1000×(1.4−1.75)/2000 = 1.575.
		/// </summary>
		private double FD_GetPX2TQJCfee(double AllFee)
		{
			double[] x = { 3000, 5000, 10000, 20000, 30000, 40000};
			double[] y = { 1.75, 1.4, 1.05, 0.79, 0.58, 0.53 };

			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 15000, the bracket is 10000 to 20000, giving 0.6 + 5000×(0.45−0.6)/10000 =
		/// 0.525.
		/// </summary>
		private double FD_GetGLYJGZfee(double AllFee)
		{
			double[] x = { 3000, 5000, 10000, 20000, 30000, 40000 };
			double[] y = { 1,0.8 ,0.6,0.45 ,0.33 ,0.3 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 45000, the bracket is 30000 to 60000, giving 0.33 + 15000×(0.25−0.33)/30000 =
		/// 0.29.
		/// </summary>
		private double FD_Getgjscjjgzfee(double AllFee)
		{
			double[] x = { 20000, 30000, 60000, 110000, 180000, 240000 };
			double[] y = { 0.38, 0.33, 0.25, 0.19, 0.14, 0.13 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}

			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// The x range is 160000 to 800000. For xx = 200000 the result is 1.69 +
		/// 40000×(1.31−1.69)/80000 = 1.5.
		/// </summary>
		private double FD_GetGcjsglfee_Sea(double AllFee)
		{
			double[] x = { 160000, 240000, 320000, 480000, 650000, 800000 };
			double[] y = { 1.69, 1.31, 1.13, 0.84, 0.69, 0.62 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}

			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 280000, the bracket is 240000 to 320000, giving 0.33 + 40000×(0.28−0.33)/80000
		/// = 0.305.
		/// </summary>
		private double FD_GetGcjsjlfee_Sea(double AllFee)
		{
			double[] x = { 160000, 240000, 320000, 480000, 650000, 800000 };
			double[] y = { 0.42, 0.33, 0.28, 0.21, 0.17, 0.15 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}

			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// Any xx up to 160000, for example 100000, returns the first rate 0.19.
		/// </summary>
		private double FD_GetXMJBZXFWfee_Sea(double AllFee)
		{
			double[] x = { 160000, 240000, 320000, 480000, 650000, 800000 };
			double[] y = { 0.19, 0.14,0.12 ,0.09 ,0.08 ,0.07 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// Any xx at or above 800000, for example 900000, returns the last rate 0.08.
		/// </summary>
		private double FD_GetXMJJJSPSfee_Sea(double AllFee)
		{
			double[] x = { 160000, 240000, 320000, 480000, 650000, 800000 };
			double[] y = { 0.23, 0.17,0.14 ,0.11 ,0.09 ,0.08 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 400000, the bracket is 320000 to 480000, giving 0.18 + 80000×(0.12−0.18)/160000
		/// = 0.15.
		/// </summary>
		private double FD_GetXMYSfee_Sea(double AllFee)
		{
			double[] x = { 160000, 240000, 320000, 480000, 650000, 800000 };
			double[] y = { 0.33, 0.22, 0.18, 0.12, 0.09, 0.08 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// The x range is 70000 to 340000. For xx = 85000 the result is 0.15 +
		/// 15000×(0.12−0.15)/30000 = 0.135.
		/// </summary>
		private double FD_GetSCRYPXfee_Sea(double AllFee)
		{
			double[] x = { 70000, 100000, 140000, 200000, 270000, 340000 };
			double[] y = { 0.15, 0.12,0.11 ,0.09 ,0.08 ,0.07};
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}

			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 120000, the bracket is 100000 to 140000, giving 0.07 + 20000×(0.06−0.07)/40000
		/// = 0.065.
		/// </summary>
		private double FD_GetGLYJGZfee_Sea(double AllFee)
		{
			double[] x = { 70000,100000  , 140000, 200000, 270000, 340000 };
			double[] y = { 0.09,0.07,0.06 ,0.05 , 0.04,0.03 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// The x range is 100000 to 480000. For xx = 120000 the result is 0.15 +
		/// 20000×(0.13−0.15)/40000 = 0.14.
		/// </summary>
		private double FD_GetSCJJGZfee_Sea(double AllFee)
		{
			double[] x = { 100000, 140000, 190000, 290000, 380000, 480000 };
			double[] y = { 0.15, 0.13, 0.12, 0.09, 0.08, 0.07 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		#endregion
		 
		#region 浙江省
		/// <summary>
		/// These tables have eight points each. For xx = 7500, the bracket is 5000 to 10000, giving
		/// 3.58 + 2500×(2.32−3.58)/5000 = 2.95.
		/// </summary>
		private double GF_GetGCJSGLfee(double AllFee)
		{
			double[] x = { 5000, 10000, 20000,40000,80000,170000,270000,360000 };
			double[] y = { 3.58,2.32,1.53,0.94,0.68,0.43,0.35,0.32 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 30000, the bracket is 20000 to 40000, giving 0.79 + 10000×(0.71−0.79)/20000 =
		/// 0.75.
		/// </summary>
		private double GF_GetGCJSJLfee(double AllFee)
		{
			double[] x = { 5000, 10000, 20000, 40000, 80000, 170000, 270000, 360000 };
			double[] y = { 1.12,0.87,0.79,0.71,0.64, 0.41, 0.34, 0.28 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];


		}

		/// <summary>
		/// This table's x points start at 3000 and differ from its neighbours. For xx = 9000 the
		/// result is 1.78 + 3000×(1.03−1.78)/6000 = 1.405.
		/// </summary>
		private double GF_GetSCZBfee(double AllFee)
		{

			double[] x = { 3000, 6000, 12000, 30000, 60000, 120000, 180000, 250000 };
			double[] y = { 2.6, 1.78, 1.03, 0.53, 0.32, 0.19,0.14, 0.11 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];


		}
		/// <summary>
		/// At or above xx 360000 the result is clamped to the last rate 0.1.
		/// </summary>
		private double GF_GetXMJSPSfee(double AllFee)
		{
			double[] x = { 5000, 10000, 20000, 40000, 80000, 170000, 270000, 360000 };
			double[] y = { 1.72, 1.18, 0.75, 0.42, 0.26, 0.16, 0.12, 0.1 };
			double xx = (double)(AllFee / 10000);

			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];

			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];

		}
		/// <summary>
		/// For xx = 60000, the bracket is 40000 to 80000, giving 0.63 + 20000×(0.36−0.63)/40000 =
		/// 0.495.
		/// </summary>
		private double GF_GetXMYSfee(double AllFee)
		{
			double[] x = { 5000, 10000, 20000, 40000, 80000, 170000, 270000, 360000 };
			double[] y = { 2.79,1.91, 1.07, 0.63, 0.36, 0.21, 0.15, 0.13 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];


		}
		/// <summary>
		/// For xx = 125000, the bracket is 80000 to 170000, giving 0.33 + 45000×(0.18−0.33)/90000 =
		/// 0.255.
		/// </summary>
		private double GF_GetXMZXfee(double AllFee)
		{
			double[] x = { 5000, 10000, 20000, 40000, 80000, 170000, 270000, 360000 };
			double[] y = { 2.16, 1.62, 1.07, 0.56, 0.33, 0.18, 0.13, 0.11 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];


		}

		#endregion

		/// <summary>
		/// These four tables share seven x points from 50000 to 5000000. For xx = 75000 the result
		/// is 0.5 + 25000×(0.43−0.5)/50000 = 0.465.
		/// </summary>
		private double GetItemCheckFee(double AllFee)
		{
			double[] x = { 50000, 100000, 200000, 500000, 1000000, 2000000, 5000000 };
			double[] y = { 0.5, 0.43, 0.35, 0.26, 0.20, 0.15, 0.10 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 150000, the bracket is 100000 to 200000, giving 0.24 + 50000×(0.20−0.24)/100000
		/// = 0.22.
		/// </summary>
		private double GetZLCheckFee_New(double AllFee)
		{
			double[] x = { 50000, 100000, 200000, 500000, 1000000, 2000000, 5000000 };
			double[] y = { 0.27, 0.24, 0.20, 0.17, 0.13, 0.10, 0.06 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;
				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 350000, the bracket is 200000 to 500000, giving 0.10 +
		/// 150000×(0.08−0.10)/300000 = 0.09.
		/// </summary>
		private double GetRationFee_New(double AllFee)
		{
			double[] x = { 50000, 100000, 200000, 500000, 1000000, 2000000, 5000000 };
			double[] y = { 0.15, 0.12, 0.10, 0.08, 0.06, 0.05, 0.04 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;
				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
		/// <summary>
		/// For xx = 750000, the bracket is 500000 to 1000000, giving 0.3 + 250000×(0.2−0.3)/500000
		/// = 0.25.
		/// </summary>
		private double GetItemCheckFee_New(double AllFee)
		{
			double[] x = { 50000, 100000, 200000, 500000, 1000000, 2000000, 5000000 };
			double[] y = { 0.9, 0.68, 0.50, 0.30, 0.20, 0.15, 0.10 };
			double xx = (double)(AllFee / 10000);
			if (xx <= x[0])
				return y[0];
			if (xx >= x[x.Length - 1])
				return y[y.Length - 1];
			int index = 0;//标识它在数组哪两个数之间
			for (int i = 0; i <= x.Length - 2; i++)
			{
				if (xx >= x[i] && xx <= x[i + 1])
				{
					index = i + 1;
					break;

				}
			}
			return (xx - x[index - 1]) * (y[index] - y[index - 1]) / (x[index] - x[index - 1]) + y[index - 1];
		}
	}
}
