/*
 * Recomputes the unit prices of the items coded A0001 to A0004 (and A0010 in the 2013 tables) and
 * stores them in PriceManual, based on the area class chosen in a combo box. The combo box, a
 * NumericUpDown and a label are read from TheGrid's UserData, UserData2 and UserData3 slots, so
 * those slots must be filled before any handler runs. cmbAerakind_SelectedIndexChanged maps the
 * combo text to an area code. Depending on TheGlobalRationSort.ID, it then passes that code to
 * fixed 2007 or 2013 price tables, or to calprice, which builds prices from database base values
 * plus a supplement. Every path ends in updatemanul, which skips items flagged isbyhand and then
 * refreshes the parent grid.
 */
using System.Data;
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using System;
using ZalbeRex.Static;

namespace ZalbeRex.PrjManualCal
{
    /// <summary>
    /// Grid data-access module for the area-class parameter row; it selects and updates that row
    /// through the GS_ManualPara stored procedures.
    /// </summary>
    public class PrjManualCal : PrjDataAccess
    {
        public PrjManualCal()
        {
            // Eight pipe-separated column captions; the areakind and addnum columns receive the
            // code and the NumericUpDown value written by the handlers below.
            GridCaption = "order|边远地区类别|一类区|二类区|三类区|四类区|areakind|addnum";
        }
        /// <summary>
        /// Returns an unexecuted command whose text is the GS_ManualPara_Select procedure name,
        /// bound to the shared m_Connection; the row argument is not used.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_Connection;
            cmd.CommandType = CommandType.Text;
            cmd.CommandText = @"DBO.GS_ManualPara_Select";

            cmd.Connection = m_Connection;
            return cmd;
        }

        /// <summary>
        /// Builds the update command with the parameters that
        /// ParameterDefine.get_UPDATE_MANUALCALSD produces for the given row, added in the order
        /// that method returns them.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {            
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandText = "[dbo].[GS_ManualPara_Update]";
            cmd.Connection = m_Connection;
            SqlParameter[] parameters = ParameterDefine.get_UPDATE_MANUALCALSD(row);
            for (int i = 0; i < parameters.Length; i++) cmd.Parameters.Add(parameters[i]);

            return cmd;
        }
        /// <summary>
        /// Also called with null arguments from AfterEdit, so it must not use sender or e.
        /// </summary>
        public void cmbAerakind_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            System.Windows.Forms.Label lblAreakind = (System.Windows.Forms.Label)TheGrid.UserData3;
            System.Windows.Forms.ComboBox cmbAerakind = (System.Windows.Forms.ComboBox)TheGrid.UserData;
            System.Windows.Forms.NumericUpDown onLin = (System.Windows.Forms.NumericUpDown)TheGrid.UserData2;

            // Text that matches none of the branches keeps code 6, the same as "六类区" and "一般地区".
            int areakind = 6;
            // The NumericUpDown is disabled first and re-enabled only in the code-11 branch, so
            // its state always follows the current choice.
            onLin.Enabled = false;
            if (cmbAerakind.Text.Equals("六类区") || cmbAerakind.Text.Equals("一般地区"))
            {
                areakind = 6;
            }
            else if (cmbAerakind.Text.Equals("七类区") || cmbAerakind.Text.Equals("一类区"))
            {
                areakind = 7;
            }
            else if (cmbAerakind.Text.Equals("八类区") || cmbAerakind.Text.Equals("二类区"))
            {
                areakind = 8;
            }
            else if (cmbAerakind.Text.Equals("九类区") || cmbAerakind.Text.Equals("三类区"))
            {
                areakind = 9;
            }
            else if (cmbAerakind.Text.Equals("十类区") || cmbAerakind.Text.Equals("四类区"))
            {
                areakind = 10;
            }
            else if (cmbAerakind.Text.Equals("十一类区") || cmbAerakind.Text.Equals("西藏") || cmbAerakind.Text.Equals("五类区/西藏二类"))
            {
                areakind = 11;
                // Only this group enables the NumericUpDown, whose value calprice uses to
                // interpolate for "十一类区".
                onLin.Enabled = true;                                
            }
            else if (cmbAerakind.Text.Equals("六类区/西藏三类"))
            {
                areakind = 12;
            }
            else if (cmbAerakind.Text.Equals("西藏四类"))
            {
                areakind = 13;
            }
            else if (cmbAerakind.Text.Equals("跨区设置"))
            {

                areakind = 14;
                // Code 14 opens a modal dialog that shares TheModule; after it closes, the label
                // is refilled by getSumlbl from the PriceManualArea percentages.
                Dialog.ManualConst.Manual2013Sd af = new Dialog.ManualConst.Manual2013Sd();
                af.TheModule= TheModule;
                af.ShowDialog();
                lblAreakind.Text = getSumlbl();
            }
            // ID 100 uses the 2007 table, which covers codes 6 to 11 only; ID 200 uses the 2013
            // table for codes 6 to 14. Any other ID goes to calprice, which reads the combo text
            // again and ignores areakind, so for example "一类区" changes no price there.
            if (TheGlobalRationSort.ID == 100)
                calprice2007(areakind);
            else if (TheGlobalRationSort.ID == 200)
                calprice2013(areakind);
            else
                calprice();

            // The code is written into the row after the first data row, in the areakind column,
            // only after the prices have been stored.
            TheGrid[TheGrid.Rows.Fixed + 1, TheGrid.ColFixed + PrjManualCalCols.Colareakind, true] = areakind;
        }

        /// <summary>
        /// Joins each PriceManualArea row with a positive AreaQuotiety as "name:value%", separated
        /// by ";" with none after the last. For example, rows (X, 30) and (Y, 70) give
        /// "X:30%;Y:70%", and no such rows give an empty string.
        /// </summary>
        public string getSumlbl()
        {
            string sqlAreaQuotiety = "select AreaName+':' + cast(AreaQuotiety as varchar(10))+'%' from dbo.PriceManualArea where AreaQuotiety>0 ";
            DataTable dtAreaQuotiety = TheModule.ExecuteDataset(CommandType.Text, sqlAreaQuotiety).Tables[0];
            string AreaQuotietyname = "";
            for (int i = 0; i <= dtAreaQuotiety.Rows.Count - 1; i++)
            {
                if (i == dtAreaQuotiety.Rows.Count - 1)
                    AreaQuotietyname += dtAreaQuotiety.Rows[i][0].ToString();
                else

                    AreaQuotietyname += dtAreaQuotiety.Rows[i][0].ToString() + ";";
            }

            return AreaQuotietyname;
        }
        /// <summary>
        /// Reprices through calprice only, not through the 2007 or 2013 tables, and only then
        /// stores the new value in the addnum column.
        /// </summary>
        public void NUPliveAdd_ValueChanged(object sender, System.EventArgs e)
        {
            calprice();
            System.Windows.Forms.NumericUpDown NUPliveAdd = (System.Windows.Forms.NumericUpDown)TheGrid.UserData2;
            TheGrid[TheGrid.Rows.Fixed + 1, TheGrid.ColFixed + PrjManualCalCols.Coladdnum, true] = NUPliveAdd.Value;
        }

        public void NUPliveAdd_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Only Enter triggers the same repricing and store as ValueChanged; other keys change
            // nothing here.
            if (e.KeyChar == '\r')
            {
                calprice();
                System.Windows.Forms.NumericUpDown NUPliveAdd = (System.Windows.Forms.NumericUpDown)TheGrid.UserData2;
                TheGrid[TheGrid.Rows.Fixed + 1, TheGrid.ColFixed + PrjManualCalCols.Coladdnum, true] = NUPliveAdd.Value;
            }
        }
        /// <summary>
        /// Fills the four ref arguments with each item code's base value from the manulStandard
        /// column expression colname, each plus one shared supplement.
        /// </summary>
        public void setnum(ref double A0001, ref double A0002, ref double A0003, ref double A0004, string colname)
        {
            double supplement = 0;

            string sql = "select orderid ,moneyaddone,moneyaddtwo,moneyaddthree,moneyaddfour from dbo.pricemanulpara ";
            //调价
            DataTable dtpricemanulpara = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            // Requires at least two rows in pricemanulpara; each moneyadd column combines row 0
            // and row 1 through Function.Multi.
            double moneyaddtwo = CommonCSharp.Function.Multi(dtpricemanulpara.Rows[0]["moneyaddtwo"], dtpricemanulpara.Rows[1]["moneyaddtwo"]);
            double moneyaddthree = CommonCSharp.Function.Multi(dtpricemanulpara.Rows[0]["moneyaddthree"], dtpricemanulpara.Rows[1]["moneyaddthree"]);
            double moneyaddfour = CommonCSharp.Function.Multi(dtpricemanulpara.Rows[0]["moneyaddfour"], dtpricemanulpara.Rows[1]["moneyaddfour"]);
            double moneyaddone = CommonCSharp.Function.Multi(dtpricemanulpara.Rows[0]["moneyaddone"], dtpricemanulpara.Rows[1]["moneyaddone"]);
            // The four combined values are summed, divided by 100 and rounded to two decimals; for
            // example, 50 + 30 + 20 + 10 gives a supplement of 1.10.
            double dbl = (moneyaddone + moneyaddtwo + moneyaddthree + moneyaddfour) / 100;
            supplement = Math.Round(dbl, 2);
            // colname is inserted into the SELECT text, so it can be an expression, as calprice
            // uses for interpolation.
            DataTable dt = getdt(colname);
            DataRow[] dr1 = dt.Select("manulCode ='A0001'");
            DataRow[] dr2 = dt.Select("manulCode ='A0002'");
            DataRow[] dr3 = dt.Select("manulCode ='A0003'");
            DataRow[] dr4 = dt.Select("manulCode ='A0004'");
            A0001 = CommonCSharp.Function.ToDouble(dr1[0][1].ToString(), 0, false) + supplement;
            A0002 = CommonCSharp.Function.ToDouble(dr2[0][1].ToString(), 0, false) + supplement;
            A0003 = CommonCSharp.Function.ToDouble(dr3[0][1].ToString(), 0, false) + supplement;
            A0004 = CommonCSharp.Function.ToDouble(dr4[0][1].ToString(), 0, false) + supplement;

        }

        /// <summary>
        /// Reads one PriceManual row's isbyhand flag by gljcode and converts it with
        /// Function.ToBool, passing false as the fallback argument.
        /// </summary>
        public bool isbyhand(string gljcode)
        {
            bool isbyhand = false;
            string sql = string.Format("select isbyhand from DBO.PriceManual where gljcode='{0}'", gljcode);
            object o = TheModule.ExecuteScalar(CommandType.Text, sql);
            isbyhand = CommonCSharp.Function.ToBool(o, false);
            return isbyhand;

        }


        /// <summary>
        /// 更新人材机表的单价
        /// </summary>
        public void updatemanul(double A0001, double A0002, double A0003, double A0004)
        {
            // One UPDATE per code, run only when that item is not flagged isbyhand, so
            // hand-entered prices are kept.
            string A0001sql = "update dbo.PriceManual set price  =" + A0001 + " where gljcode='A0001'";
            string A0002sql = "update dbo.PriceManual set price  =" + A0002 + " where gljcode='A0002'";
            string A0003sql = "update dbo.PriceManual set price  =" + A0003 + " where gljcode='A0003'";
            string A0004sql = "update dbo.PriceManual set price  =" + A0004 + " where gljcode='A0004'";
            if (!isbyhand("A0001"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0001sql);
            if (!isbyhand("A0002"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0002sql);
            if (!isbyhand("A0003"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0003sql);
            if (!isbyhand("A0004"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0004sql);

            // Refreshes the parent grid after the writes so it shows the stored prices.
            TheGrid.ParentGrid.UpdateData(true, null, null);


        }
        /// <summary>
        /// 更新人材机表的单价
        /// </summary>
        public void updatemanul(double A0001, double A0002, double A0003, double A0004, double A0010)
        {
            // Works like the four-value overload, with A0010 added under the same isbyhand check.
            string A0001sql = "update dbo.PriceManual set price  =" + A0001 + " where gljcode='A0001'";
            string A0002sql = "update dbo.PriceManual set price  =" + A0002 + " where gljcode='A0002'";
            string A0003sql = "update dbo.PriceManual set price  =" + A0003 + " where gljcode='A0003'";
            string A0004sql = "update dbo.PriceManual set price  =" + A0004 + " where gljcode='A0004'";
            string A0010sql = "update dbo.PriceManual set price  =" + A0010 + " where gljcode='A0010'";
            if (!isbyhand("A0001"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0001sql);
            if (!isbyhand("A0002"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0002sql);
            if (!isbyhand("A0003"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0003sql);
            if (!isbyhand("A0004"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0004sql);
            if (!isbyhand("A0010"))
                TheModule.ExecuteNonQuery(CommandType.Text, A0010sql);
            TheGrid.ParentGrid.UpdateData(true, null, null);



        }
        /// <summary>
        /// Array positions 0 to 4 map to A0001, A0002, A0003, A0004 and A0010; an array with fewer
        /// than five elements throws on GetValue.
        /// </summary>
        public void updatemanul(double[] mArrayx)
        {
            double a = 0;
            double b = 0;
            double c = 0;
            double d = 0;
            double e = 0;
            a = (double)mArrayx.GetValue(0);
            b = (double)mArrayx.GetValue(1);
            c = (double)mArrayx.GetValue(2);
            d = (double)mArrayx.GetValue(3);
            e = (double)mArrayx.GetValue(4);

            updatemanul(a, b, c, d, e);

        }

        /// <summary>
        /// Blends the eight 2013 area arrays by percentage. Each price is the sum, over
        /// PriceManualArea rows taken in ID order, of AreaQuotiety times the matching array's
        /// element, divided by 100.
        /// </summary>
        public void updatemanul2013Kq(double[] mArray1, double[] myArray2, double[] myArray3, double[] myArray4, double[] myArray5, double[] myArray6, double[] myArray7, double[] myArray8)
        {
            string sqlAreaQuotiety = "select ID ,AreaQuotiety from PriceManualArea order by ID ";
            // At least eight rows are needed, and row k pairs with the k-th array argument;
            // AreaQuotiety values are unboxed directly to double.
            DataTable dtAreaQuotiety = TheModule.ExecuteDataset(CommandType.Text, sqlAreaQuotiety).Tables[0];
            double a = 0;
            double b = 0;
            double c = 0;
            double d = 0;
            double e = 0;
            // Worked example for A0001: 60 on row 0 and 40 on row 1, with all others 0, gives 0.6
            // × 10.26 + 0.4 × 11.58 = 10.788.
            a = (double)dtAreaQuotiety.Rows[0][1] * (double)mArray1.GetValue(0) / 100 + (double)dtAreaQuotiety.Rows[1][1] * (double)myArray2.GetValue(0) / 100 + (double)dtAreaQuotiety.Rows[2][1] * (double)myArray3.GetValue(0) / 100 + (double)dtAreaQuotiety.Rows[3][1] * (double)myArray4.GetValue(0) / 100 + (double)dtAreaQuotiety.Rows[4][1] * (double)myArray5.GetValue(0) / 100 +
                (double)dtAreaQuotiety.Rows[5][1] * (double)myArray6.GetValue(0) / 100 + (double)dtAreaQuotiety.Rows[6][1] * (double)myArray7.GetValue(0) / 100 + (double)dtAreaQuotiety.Rows[7][1] * (double)myArray8.GetValue(0) / 100;
            b = (double)dtAreaQuotiety.Rows[0][1] * (double)mArray1.GetValue(1) / 100 + (double)dtAreaQuotiety.Rows[1][1] * (double)myArray2.GetValue(1) / 100 + (double)dtAreaQuotiety.Rows[2][1] * (double)myArray3.GetValue(1) / 100 + (double)dtAreaQuotiety.Rows[3][1] * (double)myArray4.GetValue(1) / 100 + (double)dtAreaQuotiety.Rows[4][1] * (double)myArray5.GetValue(1) / 100 +
                (double)dtAreaQuotiety.Rows[5][1] * (double)myArray6.GetValue(1) / 100 + (double)dtAreaQuotiety.Rows[6][1] * (double)myArray7.GetValue(1) / 100 + (double)dtAreaQuotiety.Rows[7][1] * (double)myArray8.GetValue(1) / 100;
            c = (double)dtAreaQuotiety.Rows[0][1] * (double)mArray1.GetValue(2) / 100 + (double)dtAreaQuotiety.Rows[1][1] * (double)myArray2.GetValue(2) / 100 + (double)dtAreaQuotiety.Rows[2][1] * (double)myArray3.GetValue(2) / 100 + (double)dtAreaQuotiety.Rows[3][1] * (double)myArray4.GetValue(2) / 100 + (double)dtAreaQuotiety.Rows[4][1] * (double)myArray5.GetValue(2) / 100 +
                (double)dtAreaQuotiety.Rows[5][1] * (double)myArray6.GetValue(2) / 100 + (double)dtAreaQuotiety.Rows[6][1] * (double)myArray7.GetValue(2) / 100 + (double)dtAreaQuotiety.Rows[7][1] * (double)myArray8.GetValue(2) / 100;
            d = (double)dtAreaQuotiety.Rows[0][1] * (double)mArray1.GetValue(3) / 100 + (double)dtAreaQuotiety.Rows[1][1] * (double)myArray2.GetValue(3) / 100 + (double)dtAreaQuotiety.Rows[2][1] * (double)myArray3.GetValue(3) / 100 + (double)dtAreaQuotiety.Rows[3][1] * (double)myArray4.GetValue(3) / 100 + (double)dtAreaQuotiety.Rows[4][1] * (double)myArray5.GetValue(3) / 100 +
               (double)dtAreaQuotiety.Rows[5][1] * (double)myArray6.GetValue(3) / 100 + (double)dtAreaQuotiety.Rows[6][1] * (double)myArray7.GetValue(3) / 100 + (double)dtAreaQuotiety.Rows[7][1] * (double)myArray8.GetValue(3) / 100;
            e = (double)dtAreaQuotiety.Rows[0][1] * (double)mArray1.GetValue(4) / 100 + (double)dtAreaQuotiety.Rows[1][1] * (double)myArray2.GetValue(4) / 100 + (double)dtAreaQuotiety.Rows[2][1] * (double)myArray3.GetValue(4) / 100 + (double)dtAreaQuotiety.Rows[3][1] * (double)myArray4.GetValue(4) / 100 + (double)dtAreaQuotiety.Rows[4][1] * (double)myArray5.GetValue(4) / 100 +
                  (double)dtAreaQuotiety.Rows[5][1] * (double)myArray6.GetValue(4) / 100 + (double)dtAreaQuotiety.Rows[6][1] * (double)myArray7.GetValue(4) / 100 + (double)dtAreaQuotiety.Rows[7][1] * (double)myArray8.GetValue(4) / 100;
            updatemanul(a, b, c, d, e);
        }

        /// <summary>
        /// Returns manulcode plus one column or expression from SDFoundation.dbo.manulStandard;
        /// setnum reads that value at index 1.
        /// </summary>
        public DataTable getdt(string colname)
        {
            string sql = "select manulcode,{0} from SDFoundation.dbo.manulStandard";
            sql = string.Format(sql, colname);
            DataTable dt = TheModule.ExecuteDataset(CommandType.Text, sql).Tables[0];
            return dt;
        }

        /// <summary>
        /// Database-driven pricing keyed on the combo text. "六类区" to "十类区" each read one
        /// manulStandard column, and "十一类区" interpolates by the NumericUpDown value; any other text
        /// changes nothing.
        /// </summary>
        public   void calprice()
        {
            System.Windows.Forms.ComboBox cmbAerakind = (System.Windows.Forms.ComboBox)TheGrid.UserData;
            System.Windows.Forms.NumericUpDown NUPliveAdd = (System.Windows.Forms.NumericUpDown)TheGrid.UserData2;
            double a = 0;
            double b = 0;
            double c = 0;
            double d = 0;
            if (cmbAerakind.Text.Equals("六类区"))
            {
                setnum(ref a, ref b, ref c, ref d, "SixNum");
                updatemanul(a, b, c, d);

            }
            else if (cmbAerakind.Text.Equals("七类区"))
            {
                setnum(ref a, ref b, ref c, ref d, "SevenNum");
                updatemanul(a, b, c, d);
            }
            else if (cmbAerakind.Text.Equals("八类区"))
            {
                setnum(ref a, ref b, ref c, ref d, "EightNum");
                updatemanul(a, b, c, d);
            }
            else if (cmbAerakind.Text.Equals("九类区"))
            {
                setnum(ref a, ref b, ref c, ref d, "nineNum");
                updatemanul(a, b, c, d);
            }
            else if (cmbAerakind.Text.Equals("十类区"))
            {
                setnum(ref a, ref b, ref c, ref d, "tenNum");
                updatemanul(a, b, c, d);
            }
            else if (cmbAerakind.Text.Equals("十一类区"))
            {
                double addnum = CommonCSharp.Function.ToDouble(NUPliveAdd.Value.ToString(), 10, false);
                if (addnum >= 0 && addnum < 10)
                {
                    // Each 10-wide band interpolates linearly between two adjacent columns; for
                    // example, 25 gives EleAndtwo + (EleAndThree - EleAndtwo) × 5/10, halfway
                    // between them.
                    setnum(ref a, ref b, ref c, ref d, "ElevenNum+(EleAndone-ElevenNum)*" + addnum + "/10");
                    updatemanul(a, b, c, d);
                }
                else if (addnum >= 10 && addnum < 20)
                {
                    setnum(ref a, ref b, ref c, ref d, "EleAndone+(EleAndtwo-EleAndone)*(" + addnum + "-10)/10");
                    updatemanul(a, b, c, d);
                }
                else if (addnum >= 20 && addnum < 30)
                {
                    setnum(ref a, ref b, ref c, ref d, "EleAndtwo+(EleAndThree-EleAndtwo)*(" + addnum + "-20)/10");
                    updatemanul(a, b, c, d);
                }
                else if (addnum >= 30 && addnum < 40)
                {
                    setnum(ref a, ref b, ref c, ref d, "EleAndThree+(EleAndFour-EleAndThree)*(" + addnum + "-30)/10");
                    updatemanul(a, b, c, d);

                }
                else if (addnum >= 40 && addnum < 50)
                {
                    setnum(ref a, ref b, ref c, ref d, "EleAndFour+(EleAndFive-EleAndFour)*(" + addnum + "-40)/10");
                    updatemanul(a, b, c, d);
                }
                else if (addnum >= 50)
                {
                    // From 50 upward the 40–50 formula is reused, so the line through EleAndFour
                    // and EleAndFive continues past EleAndFive; for example, 60 gives EleAndFour +
                    // 2 × (EleAndFive - EleAndFour).
                    setnum(ref a, ref b, ref c, ref d, "EleAndFour+(EleAndFive-EleAndFour)*(" + addnum + "-40)/10");
                    updatemanul(a, b, c, d);
                }
            }
        }
        /// <summary>
        /// 改价系数表【四川交通2007】
        /// </summary>
        public void calprice2007(int areakind)
        {
            // Sets fixed A0001 to A0004 prices for codes 6 to 11; A0010 is not written, and codes
            // 12 to 14 change nothing.
            switch (areakind)
            {
                case 6:
                updatemanul(9.46, 6.99, 5.44, 4.46);

                break;
                case 7:
                updatemanul(10.41, 7.69, 5.98, 4.91);

                break;
                case 8:
                updatemanul(11.36, 8.38, 6.53, 5.36);

                break;
                case 9:
                updatemanul(12.30, 9.08, 7.07, 5.80);

                break;
                case 10:
                updatemanul(13.25, 9.78, 7.61, 6.25);

                break;
                case 11:
                updatemanul(14.20, 10.48, 8.16, 6.70);
                break;

            }
        }
        /// <summary>
        /// 改价系数表【交通2013】
        /// </summary>
        public void calprice2013(int areakind)
        {
            // One five-value array per code 6 to 13, in updatemanul(double[]) order and ending
            // with A0010; code 14 mixes all eight through updatemanul2013Kq by area percentages.
            double[] mArray1 = new double[] { 10.26, 7.61, 5.95, 4.9, 1.0 };
            double[] myArray2 = new double[] { 11.58, 8.6, 6.74, 5.56, 1.13 };
            double[] myArray3 = new double[] { 12.53, 9.37, 7.38, 6.13, 1.23 };
            double[] myArray4 = new double[] { 13.78, 10.37, 8.23, 6.88, 1.37 };
            double[] myArray5 = new double[] { 14.95, 11.24, 8.92, 7.45, 1.48 };
            double[] myArray6 = new double[] { 16.56, 12.51, 9.97, 8.36, 1.65 };
            double[] myArray7 = new double[] { 17.82, 13.55, 10.87, 9.18, 1.79 };
            double[] myArray8 = new double[] { 19.18, 14.68, 11.86, 10.08, 1.94 };
            switch (areakind)
            {
                case 6:
                    updatemanul(mArray1);
                    break;
                case 7:
                    updatemanul(myArray2);
                    break;
                case 8:
                    updatemanul(myArray3);
                    break;
                case 9:
                    updatemanul(myArray4);
                    break;
                case 10:
                    updatemanul(myArray5);
                    break;
                case 11:
                    updatemanul(myArray6);
                    break;
                case 12:
                    updatemanul(myArray7);
                    break;
                case 13:
                    updatemanul(myArray8);
                    break;
                case 14:
                    updatemanul2013Kq(mArray1,  myArray2,  myArray3,  myArray4,  myArray5,myArray6, myArray7, myArray8);
                    break;
            }
        }
        public void FormulaChanged(BaseGrid grid, int row)
        {

        }

        /// <summary>
        /// Any finished edit recomputes prices from the current combo choice, passing a null sender
        /// and null args.
        /// </summary>
        public override void AfterEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            cmbAerakind_SelectedIndexChanged(null, null);

        }
        public override void OnBeforeEdit(BaseGrid grid, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // The first data row (index Rows.Fixed) is read-only; the handlers write their codes
            // into the row after it.
            if (e.Row == grid.Rows.Fixed)
                e.Cancel = true;
        }
        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            decimal number = 0;
            try
            {
                base.OnDrawOwnerCell(grid, e);
                // Header rows and out-of-range cells keep the base class's drawing.
                if (e.Row < grid.Rows.Fixed || e.Row >= grid.Rows.Count) return;
                if (e.Col < 0 || e.Col >= grid.Cols.Count) return;
                int col = e.Col - grid.ColFixed;
                // Only columns beyond Colorder + 1, counted from ColFixed, are subject to
                // blanking.
                if (col > PrjManualCalCols.Colorder + 1)
                {
                    try
                    {
                        // Text that does not parse is treated as 0 and so is also drawn blank; any
                        // value with magnitude under 0.0001 counts as zero.
                        number = decimal.Parse((grid[e.Row, e.Col]).ToString());
                    }
                    catch (Exception)
                    {
                        number = 0;
                    }
                    if (Math.Abs(number) < 0.0001m)
                        e.Text = "";

                }
            }
            catch (Exception) { }
        }

    }
    }
