/*
 * Fee calculations and cost-formula evaluation for a tree-structured cost grid, plus the grid's
 * tree-edit event hooks. Two fee helpers interpolate between fixed breakpoint tables, and the
 * other helpers read a single value back from a stored procedure or from keyed SQL text. A cell
 * formula is turned into a number in stages: codes in braces are resolved to tree IDs in
 * ReplaceUserCode2TreeID, then getPricesForID refills the PricesFee, FixtureFee and FeeForAmount
 * lookups from the grid, and ParseFormulaTreeID2Value swaps the IDs for sums before the expression
 * is evaluated. Moving, re-leveling, inserting or deleting nodes recomputes the totals through
 * StartAggrate, and the before-hooks refuse edits on total, freight and priced rows.
 */
using System;



using VbLibrary;

using CommonCSharp;

using System.Data;

using System.Windows.Forms;

using System.Text.RegularExpressions;

using C1.Win.C1FlexGrid;

using CustomFormula;


namespace ZalbeRex.PrjStepGys

{
    public partial class BasePrjStepGys : PrjDataAccess

    {

        #region 公式相关函数

        /// <summary>
        /// Divides AllFee by 10000 and maps the result through a piecewise-linear table. At or
        /// below 200 it returns 9. Above 2,000,000 it returns a flat 1.7% when IsMeasurement is
        /// true and 1.6% when false; those two ifs cover both bool values, so that branch never
        /// falls through. Example: AllFee 3,500,000 gives 350, which lies between 200 and 500, so
        /// the result is (350-200)*(20.9-9)/(500-200)+9 = 14.95.
        /// </summary>
        public double GetItemMeasurementDesignBaseFee(double AllFee,bool IsMeasurement)

        {

            // Breakpoints in ascending order. Each entry lines up by index with formula1Refer, so
            // both arrays must keep the same length and order.
            double[] scopeRefer =  {200,500,1000,3000,5000,8000,10000,20000,40000,60000,

                                   80000,100000,200000,400000,600000,800000,1000000,2000000};

            double[] formula1Refer ={9,20.9,38.8,103.8,163.9,249.6,304.8,566.8,

                                    1054,1515.2,1960.1,2393.4,4450.8,8276.7,11897.5,

                                    15391.4,18793.8,34948.9};

            double AllFee_YUAN = AllFee / 10000;

            if( AllFee_YUAN <= scopeRefer[0])

                return formula1Refer[0];

            else if (AllFee_YUAN > scopeRefer[scopeRefer.Length - 1])

            {

                if (IsMeasurement == true)

                    return AllFee_YUAN * 1.7 / 100;

                if (IsMeasurement == false)

                    return AllFee_YUAN * 1.6 / 100;

            }

            int i=0;

            // Finds the first segment [scopeRefer[j], scopeRefer[j+1]] that holds the value. An
            // exact breakpoint such as 500 matches the earlier segment, and the interpolation then
            // returns that segment's upper table value.
            for (int j = 0; j <= scopeRefer.Length - 2; j++)

            {

                if (AllFee_YUAN >=scopeRefer[j] && AllFee_YUAN <= scopeRefer[j + 1])

                {

                    i = j + 1;

                    break;

                }

            }

            // Linear interpolation between table points i-1 and i. The i stays at least 1 here,
            // because the out-of-range cases returned above.
            return (AllFee_YUAN - scopeRefer[i - 1]) * (formula1Refer[i] - formula1Refer[i - 1]) / (scopeRefer[i] - scopeRefer[i - 1]) + formula1Refer[i - 1];

        }

        /// <summary>
        /// Uses the same interpolation scheme as GetItemMeasurementDesignBaseFee with a different
        /// table. Example: AllFee 60,000,000 gives 6000, which lies between 5000 and 8000, so the
        /// result is (6000-5000)*(139.1-92.7)/3000+92.7 ≈ 108.17.
        /// </summary>
        public double GetItemPreFee(double AllFee)

        {

            double[] scopeRefer = {500,1000,3000,5000,8000,

                                   10000,20000,40000,60000,80000,

                                   100000,200000,400000,600000,800000,

                                   1000000,2000000};

            double[] formula1Refer = {12,22.2,59.5,92.7,139.1,

                                     168.07,307.12,560.8,791.5,1008.25,

                                     1215.1,2207.5,4002.6,5626.5,7145.8,

                                     8591.2,15506.2};

            double AllFee_YUAN = AllFee / 10000;

            if ( AllFee_YUAN <= scopeRefer[0])

            {

                return formula1Refer[0];

            }

            else if (AllFee_YUAN > scopeRefer[scopeRefer.Length - 1])

            {

                // Past the last breakpoint, it extends the last table value by 0.77% of the
                // excess. For 2,100,000 that is 15506.2 + 100,000*0.77/100 = 16276.2.
                return formula1Refer[formula1Refer.Length - 1] + (AllFee_YUAN - scopeRefer[scopeRefer.Length - 1]) * 0.77 / 100;

            }

            else

            {

                int i=0;

                for (int j = 0; j <= scopeRefer.Length - 2; j++)

                {

                    if (AllFee_YUAN >= scopeRefer[j] && AllFee_YUAN <= scopeRefer[j + 1])

                    {

                        i = j + 1;

                        break;

                    }

                }

                return (AllFee_YUAN - scopeRefer[i - 1]) * (formula1Refer[i] - formula1Refer[i - 1]) / (scopeRefer[i] - scopeRefer[i - 1]) + formula1Refer[i - 1];

            }

        }

        private double GetConstructManageFee(double AllFee)

        {

            DataTable dt = TheModule. ExecuteDataset("GS_Dependfee_GetConstructManageFee", AllFee).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d,false);

        }

        private double GetSBGetBBFee(double AllFee)

        {

            DataTable dt = TheModule. ExecuteDataset("GS_Dependfee_GetMachineBB", AllFee).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetServiceGetBBFee(double AllFee)

        {

            DataTable dt = TheModule. ExecuteDataset("GS_Dependfee_GetSeviceBB",AllFee).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetEngineerGetBBFee(double AllFee)

        {

            DataTable dt = TheModule. ExecuteDataset("GS_Dependfee_GetEnginerBB", AllFee).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetTechFee(double AllFee)

        {

            DataTable dt = TheModule. ExecuteDataset("GS_Dependfee_GetTechFee", AllFee).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetJSGLFee(double JAFee)

        {

            // Gets SQL text from Resource.Items by key, with the fee passed in. CR/LF pairs become
            // spaces before the text is executed as a plain command, and the first cell of the
            // result is the fee.
            string[] cmdSql = { "20110425_jsglFee" };

            string Sql = Resource.Items[cmdSql[0],JAFee];

            Sql = Sql.Replace("\r\n", " ");

            DataTable dt = TheModule. ExecuteDataset(System.Data.CommandType.Text ,Sql).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetJSGLFeeHD(double JAFee)

        {

            // Uses the default key unless the project's RationSortID equals one specific
            // Ration_set member and is2014 is set. Only in that case does the 2014 key replace it.
            // GetJSGLFeeSN chooses its key the same way.
            string kind = "20130908_JSGLFHD_GS";

            if (TheModule.m_PrjProperty.RationSortID == (int)Ration_set.李宁)

                if (TheModule.m_PrjProperty.is2014 == true) kind = "201503_JSGLFHD_GS2014"; //2014新增

            string[] cmdSql = { kind };

            string Sql = Resource.Items[cmdSql[0], JAFee];

            Sql = Sql.Replace("\r\n", " ");

            DataTable dt = TheModule.ExecuteDataset(System.Data.CommandType.Text, Sql).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetJSGLFeeSN(double JAFee)

        {

            string kind = "20130908_JSGLFSN_GS";

            if (TheModule.m_PrjProperty.RationSortID == (int)Ration_set.李宁)

                if (TheModule.m_PrjProperty.is2014 == true) kind = "201503_JSGLFSN_GS2014"; //2014新增

            string[] cmdSql = { kind };

            string Sql = Resource.Items[cmdSql[0], JAFee];

            Sql = Sql.Replace("\r\n", " ");

            DataTable dt = TheModule.ExecuteDataset(System.Data.CommandType.Text, Sql).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetJSGLFeeYS(double JAFee)

        {

            // Queries only for that Ration_set member with is2014 set, and returns 0 in every
            // other case.
            if (TheModule.m_PrjProperty.RationSortID == (int)Ration_set.李宁)

                if (TheModule.m_PrjProperty.is2014 == true)

                {

                    string[] cmdSql = { "201503_JSGLFYS_GS2014" }; //2014新增

                    string Sql = Resource.Items[cmdSql[0], JAFee];

                    Sql = Sql.Replace("\r\n", " ");

                    DataTable dt = TheModule.ExecuteDataset(System.Data.CommandType.Text, Sql).Tables[0];

                    return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

                }

            return 0;

            

        }

        private double GetJJFWJAFee(double JAFee)

        {

            string[] cmdSql = { "20110425_JJFWfee_JS" };

            string Sql = Resource.Items[cmdSql[0],JAFee ];

            Sql = Sql.Replace("\r\n", " ");

            DataTable dt = TheModule.ExecuteDataset( System.Data.CommandType.Text ,Sql ).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetJJFWSBFee(double SBFee)

        {

            string[] cmdSql = { "20110425_JJFWfee_SB" };

            string Sql = Resource.Items[cmdSql[0],SBFee ];

            Sql = Sql.Replace("\r\n", " ");

            DataTable dt = TheModule.ExecuteDataset( System.Data.CommandType.Text ,Sql ).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        private double GetJTGJFee(double JAFee_first)

        {

            // The two RationSortID checks compare against different members, so at most one
            // override applies. The is2014 key applies only together with its member.
            string kind = "20110425_jtGJFee";

            if (TheModule.m_PrjProperty.RationSortID == (int)Ration_set.婴姬姬)

                kind = "20130908_JTGZF_GS";
            if (TheModule.m_PrjProperty.RationSortID == (int)Ration_set.李宁)

                if (TheModule.m_PrjProperty.is2014 == true) kind = "201503_JTGjFee_GS2014";

            string[] cmdSql = { kind };

            string Sql = Resource.Items[cmdSql[0], JAFee_first];

            Sql = Sql.Replace("\r\n", " ");

            DataTable dt = TheModule.ExecuteDataset(System.Data.CommandType.Text, Sql).Tables[0];

            return CommonCSharp.Function.ToDouble(dt.Rows[0][0], 0d, false);

        }

        #endregion

        #region ParseAndCalclute

        /// <summary>
        /// Rebuilds the three lookups keyed by each row's tree ID. PricesFee and FixtureFee hold
        /// colTotal and colFixtureTotal scaled by PriceBase, and FeeForAmount holds the unscaled
        /// colAmount. Empty cells store 0. A non-numeric cell makes double.Parse throw, and the
        /// exception leaves this method.
        /// </summary>
        private void getPricesForID()

        {

            int colTreeID = TheGrid.ColFixed + PrjStepGysCols.colTreeID;

            int colTotal = TheGrid.ColFixed + PrjStepGysCols.colTotal;

            int colFixtureTotal = TheGrid.ColFixed + PrjStepGysCols.colFixtureTotal;

            int colIsSum = TheGrid.ColFixed + PrjStepGysCols.colIsSum;

            int colAmount = TheGrid.ColFixed + PrjStepGysCols.colAmount;

            for (int i = TheGrid.Rows.Fixed; i < TheGrid.Rows.Count; i++)

            {

                bool ISsum=false;

                // Skips total rows. When colIsSum is empty or not a bool, the cast throws, the
                // exception is ignored, and the row is processed like an ordinary one.
                try

                {

                    ISsum = (bool)TheGrid[i, colIsSum];

                    if (ISsum)

                    {

                        continue;

                    }

                }

                catch (Exception ex)

                {

                    ex.ToString();

                }

                #region 20170907 自动增加二级费用

                if (TheGrid[i, colTotal] == null)

                    PricesFee[TheGrid[i, colTreeID].ToString()] = 0;

                else

                    PricesFee[TheGrid[i, colTreeID].ToString()] = double.Parse(TheGrid[i, colTotal].ToString()) * PriceBase;

                if (TheGrid[i, colFixtureTotal] == null)

                    FixtureFee[TheGrid[i, colTreeID].ToString()] = 0;

                else

                    FixtureFee[TheGrid[i, colTreeID].ToString()] = double.Parse(TheGrid[i, colFixtureTotal].ToString()) * PriceBase;

                if (TheGrid[i,colAmount] == null)

                    FeeForAmount[TheGrid[i,colTreeID].ToString()] = 0;

                else

                    FeeForAmount[TheGrid[i, colTreeID].ToString()] = double.Parse(TheGrid[i, colAmount].ToString());

                #endregion

            }

        }

        /// <summary>
        /// Adds up the siblings that come before the given row, from the first sibling up to but
        /// not including the row itself. The walk includes total rows. It returns false when the
        /// row is its own first sibling, meaning nothing lies above it. Only Amount is reset;
        /// FixAmount and AmountTotal add onto whatever the caller passes in, so callers must start
        /// them at zero.
        /// </summary>
        protected virtual bool CalcluteSumOfAbove(int row,ref double Amount,ref double FixAmount,ref double AmountTotal)

        {

            Amount = 0;

            C1FlexGrid grid = TheGrid;

            Node node = grid.Rows[row].Node;

            Node nodeParent = node.GetNode(NodeTypeEnum.FirstSibling);

            if (nodeParent == null || nodeParent.Row.Index == node.Row.Index)

                return false;

            while (!(nodeParent == null || nodeParent.Row.Index == node.Row.Index))

            {

                double dblAmount = CommonCSharp.Function.ToDouble(nodeParent.Row[grid.Cols.Fixed + PrjStepGysCols.colTotal], 0d, false);

                double dblFixureAmount = CommonCSharp.Function.ToDouble(nodeParent.Row[grid.Cols.Fixed + PrjStepGysCols.colFixtureTotal], 0d, false);

                double dblFixureNum = CommonCSharp.Function.ToDouble(nodeParent.Row[grid.Cols.Fixed + PrjStepGysCols.colAmount], 0d, false);

                #region 20170907 自动增加二级费用

                // Scales by PriceBase and rounds to the nearest hundred. For example, a scaled
                // value of 12367 becomes 123.67, rounds to 124, and ends as 12400. Math.Round's
                // default sends .5 cases to the even neighbour. Quantities in AmountTotal are
                // neither scaled nor rounded.
                dblAmount *= PriceBase;

                dblFixureAmount *= PriceBase;

                dblAmount = Math.Round(dblAmount / 100, 0);

                dblFixureAmount = Math.Round(dblFixureAmount / 100, 0);

                dblAmount *= 100;

                dblFixureAmount *= 100;

                #endregion

                Amount += dblAmount;

                FixAmount += dblFixureAmount;

                AmountTotal += dblFixureNum;

                nodeParent = nodeParent.GetNode(NodeTypeEnum.NextSibling);

            }

            return true;

        }

        /// <summary>
        /// Evaluates the formula text in the given cell and puts the result in amount. It returns
        /// false for an empty cell, a row without a tree node, unbalanced braces, an unresolved
        /// code, or any failure while substituting or evaluating. The order matters: user codes
        /// become tree IDs first, then the lookups are refilled from the grid, and only then are
        /// the IDs replaced by numbers.
        /// </summary>
        private Boolean ParseAndCalcluteCalBase(int row, int col, ref double amount)

        {

            BaseGrid grid = TheGrid;

            string calBase = grid[row, col] == null ? "" : grid[row, col].ToString();

            if (calBase == null || calBase.Trim().Length <= 0) return false;



            Node node = grid.Rows[row].Node;

            if (node == null) return false;



            GysFormula.FillAllValueKind(ref calBase);

            // The matches are taken after FillAllValueKind has rewritten calBase, so their indexes
            // refer to the rewritten text that ReplaceUserCode2TreeID edits.
            MatchCollection matches = GysFormula.GetUserCode(calBase);

            bool pr = CommonCSharp.Function.CountChar(calBase, '{') == CommonCSharp.Function.CountChar(calBase, '}');

            if (!pr) return false;



            int errCode = -1;

            pr = ReplaceUserCode2TreeID(grid.Rows[row].Node, matches, ref calBase, ref errCode);

            if (!pr) return false;



            // This refresh must come before ParseFormulaTreeID2Value, which reads PricesFee,
            // FixtureFee and FeeForAmount.
            getPricesForID();



            if (!ParseFormulaTreeID2Value(ref calBase)) return false;

            try
            {
                amount = CalcluteNormalExpress.Calclute(calBase);
            }
            catch (Exception )
            {
                return false;

            }



            return true;

        }

        /// <summary>
        /// Rewrites each brace token in place, working from the last match to the first. Going
        /// backwards keeps the Index values of earlier matches valid while later replacements
        /// change the string's length. A token is either one code or two codes joined by '~'; any
        /// more parts fail.
        /// </summary>
        private bool ReplaceUserCode2TreeID(Node node, MatchCollection m, ref string formula,ref int errCode)

        {

            errCode = localError.OK;



            for (int i = m.Count - 1; i >= 0; i--)

            {

                string pType = m[i].Value;



                string _primer = pType.Replace("{", "").Replace("}", "");

                string[] array = _primer.Split('~');

                if (array.Length > 2) return false;

                if (array.Length == 1)

                {

                    string userCode = array[0]; Node findedNode = null;

                    object treeID = FindTreeIDForUserCode(node, userCode, ref errCode, ref findedNode);

                    // The code refers to the formula's own row, or to one of its ancestors, since
                    // the lookup climbs. The token is then replaced by a sum over the siblings
                    // above the row.
                    if (localError.RefSefl == errCode)

                    {

                        double dblam = 0, dblFixAmount = 0, AmountTotal = 0;

                        if (!CalcluteSumOfAbove(node.Row.Index, ref dblam, ref dblFixAmount, ref AmountTotal)) return false;

                        // The span covers the token plus the three characters after it, so the
                        // suffix is consumed together with the token. At least three characters
                        // must follow the match or Substring throws. Ending in 设备费 picks the
                        // equipment sum, ending in 数量 picks the quantity sum, and anything else
                        // picks the amount sum.
                        string StrTemp = formula.Substring(m[i].Index, m[i].Length + 3);

                        if(StrTemp.Trim().EndsWith("设备费"))

                            formula = CommonCSharp.Function.ReplaceStringRange(formula, dblFixAmount.ToString(),m[i].Index, m[i].Length + 3);

                        else if (StrTemp.Trim().EndsWith("数量"))

                            formula = CommonCSharp.Function.ReplaceStringRange(formula, AmountTotal.ToString(), m[i].Index, m[i].Length + 3);

                        else

                            formula = CommonCSharp.Function.ReplaceStringRange(formula, dblam.ToString(), m[i].Index, m[i].Length + 3);

                    }

                    else if (errCode == localError.OK)

                    {

                        // A resolved code becomes its tree ID in braces, for example {AB} becomes
                        // {17} when row AB has tree ID 17. ParseFormulaTreeID2Value later turns
                        // that into a value.
                        pType = "{" + treeID.ToString() + "}";

                        formula = CommonCSharp.Function.ReplaceStringRange(formula, pType, m[i].Index, m[i].Length);

                    }

                    else

                        return false;

                }

                else

                {

                    string treeCode1 = array[0];

                    string treeCode2 = array[1];



                    int _errCode1 = localError.OK, _errCode2 = localError.OK;

                    Node find1 = null;

                    Node find2 = null;

                    object _treeID1 = FindTreeIDForUserCode(node, treeCode1, ref _errCode1, ref find1);

                    object _treeID2 = FindTreeIDForUserCode(node, treeCode2, ref _errCode2, ref find2);

                    // Both ends of a range must be found, and they must sit at the same level:
                    // either both have no parent, or both parents have the same tree ID.
                    if (find1 == null || find2 == null) return false;

                    if (_errCode1 != localError.OK || _errCode2 != localError.OK) return false;

                    Node par1 = find1.GetNode(NodeTypeEnum.Parent);

                    Node par2 = find2.GetNode(NodeTypeEnum.Parent);

                    if (par2 == null || par1 == null)

                    {

                        if (par1 != par2) return false; //只允许出现同级

                    }

                    else

                    {

                        object par1ID = par1.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeID];

                        object par2ID = par2.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeID];

                        if (!par1ID.Equals(par2ID)) return false;//只允许出现同级

                    }

                    

                    // Orders the two ends so find1 is the upper row, letting the walk move forward
                    // through NextSibling.
                    Node swap = find2;

                    if (find1.Row.Index > find2.Row.Index)

                    {

                        find2 = find1;

                        find1 = swap;

                    }

                    string Code = node.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString();

                    string strForFormula = "";

                    while (find1 != null)

                    {

                        string Code2 = find1.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString();

                        // Skips any row whose tree code is a prefix of the formula row's tree
                        // code, which means the row itself or one of its ancestors, and it also
                        // skips total rows. This keeps a range from including the row being
                        // computed. Code.Substring assumes Code2 is no longer than Code.
                        bool isSub = find1.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeCode].ToString().Equals(Code.Substring(0, Code2.Length));

                        if (isSub || Issum(find1.Row))

                        {

                            if (find1.Row.Index >= find2.Row.Index)
                                break;

                            find1 = find1.GetNode(NodeTypeEnum.NextSibling);

                            continue;

                        }

                        // Collects the tree IDs that are kept. For siblings with tree IDs 11, 12
                        // and 13 between the two ends, the token becomes {11,12,13}.
                        strForFormula += find1.Row[TheGrid.ColFixed + PrjStepGysCols.colTreeID].ToString() + ",";

                        if( find1 == null || find1.Row.Index >= find2.Row.Index )

                            break;

                        find1 = find1.GetNode(NodeTypeEnum.NextSibling);

                    }

                    // Dropping the trailing comma assumes at least one ID was collected.
                    strForFormula = strForFormula.Substring(0, strForFormula.Length - 1);

                    pType = "{" + strForFormula + "}";

                    formula = CommonCSharp.Function.ReplaceStringRange(formula, pType, m[i].Index, m[i].Length);

                }



            }



            return true;

        }

        /// <summary>
        /// Searches the code column of the node's siblings, starting from the first sibling. If
        /// nothing matches, it repeats the search one level up from the parent, climbing until a
        /// match is found or there is no parent left. The cell value is trimmed before it is
        /// compared, but userCode is not. A match on the row being searched from gives RefSefl with
        /// a null result, and after climbing that row is an ancestor. A successful match sets
        /// findedNode and returns that row's tree ID.
        /// </summary>
        private object FindTreeIDForUserCode(Node node, string userCode, ref int ErrCode, ref Node findedNode)

        {

            Node par = node.GetNode(NodeTypeEnum.FirstSibling);

            Node find = null;

            if (par == null) find = node; else find = par;

            if (find == null) find = node.GetNode(NodeTypeEnum.NextSibling);



            int CodeField = TheGrid.ColFixed + PrjStepGysCols.colCode;

            int colTreeID = TheGrid.ColFixed + PrjStepGysCols.colTreeID;

            while (find != null)

            {

                string _code = find.Row[CodeField] == null ? "" : find.Row[CodeField].ToString();

                if (_code.Trim().Equals(userCode))

                {

                    if (find.Row.Index.Equals(node.Row.Index))//自己引用自己

                    {

                        ErrCode = localError.RefSefl;

                        return null;

                    }

                    findedNode = find;

                    ErrCode = localError.OK;

                    return find.Row[colTreeID];

                }



                find = find.GetNode(NodeTypeEnum.NextSibling);

            }

            ErrCode = localError.NotFindTreeID;

            // Despite the variable's name, this is the parent node, and the recursion searches
            // among the parent's siblings.
            Node child = node.GetNode(NodeTypeEnum.Parent);

            if (child != null) return FindTreeIDForUserCode(child, userCode, ref ErrCode, ref findedNode);



            return null;

        }

        /// <summary>
        /// For each pattern in GysFormula.ValueKindReg, every match is replaced by a bracketed sum
        /// of values looked up by tree ID. For example, {11,12} with PricesFee values 500 and 300
        /// becomes (500+300). Any exception, such as an ID missing from a lookup, makes the method
        /// return false.
        /// </summary>
        protected virtual bool ParseFormulaTreeID2Value(ref string calBase)

        {

            try

            {

                string[] array=GysFormula.ValueKindReg;



                for (int t = 0; t < array.Length; t++)

                {

                    #region 20170907 自动增加二级费

                    int flag = 0;

                    // The pattern text decides which lookup is used: 数量 selects FeeForAmount, 设备费
                    // selects FixtureFee, and anything else selects PricesFee. Quantity is checked
                    // first, so a pattern containing both uses FeeForAmount.
                    if (-1 != array[t].IndexOf("数量")) flag = 2;

                    else if (-1 != array[t].IndexOf("设备费")) flag = 1;

                    #endregion

                    Regex reg = new Regex(array[t], RegexOptions.Compiled);

                    MatchCollection ms = reg.Matches(calBase);

                    // Matches are processed from last to first so the indexes of earlier matches
                    // stay valid after each replacement.
                    for (int i = ms.Count - 1; i >= 0; i--)

                    {

                        string pType = ms[i].Value;

                        // Only the text up to the first closing brace holds IDs. The whole match,
                        // including any suffix the pattern covers, is replaced by the sum.
                        pType = pType.Substring(0, pType.IndexOf("}") + 1);



                        pType = pType.Replace("{", "").Replace("}", "");

                        string[] TreeIDs = pType.Split(',');



                        pType = "(";

                        for (int j = 0; j < TreeIDs.Length; j++)

                        {

                            #region 20170907 自动增加二级费用

                            if(1==flag)

                                pType +=FixtureFee[TreeIDs[j].Trim()].ToString();

                            else if(2==flag)

                                pType +=FeeForAmount[TreeIDs[j].Trim()].ToString();

                            else

                                pType += PricesFee[TreeIDs[j].Trim()].ToString();

                            #endregion

                            pType += "+";

                        }

                        pType = pType.Substring(0, pType.Length - 1) + ")";

                        calBase = CommonCSharp.Function.ReplaceStringRange(calBase, pType, ms[i].Index, ms[i].Length);

                    }

                }

                return true;

            }

            catch (Exception )

            {

                return false;

            }

        }

        #endregion

        /// <summary>
        /// Overridable table name; this class returns a fixed value.
        /// </summary>
        protected virtual string TableName

        {

            get { return "建筑清单"; }

        }

        /// <summary>
        /// After a node moves down, it recomputes the totals with a wait cursor shown. Errors are
        /// swallowed, and the finally block always restores the cursor. The other after-move,
        /// re-level and insert hooks below work the same way.
        /// </summary>
        public override void OnAfterNodeMoveDown(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)

        {

            try

            {

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                StartAggrate(true);

            }

            catch (Exception ex)

            { ex.ToString(); }

            finally

            {

                System.Windows.Forms.Cursor.Current = Cursors.Default;

            }

        }

        public override void OnBeforeDelete(BaseGrid grid, int row, ref bool canDelete)

        {

            // Lets the base class decide first, then always forbids deleting the first data row,
            // whatever the base returned.
            base.OnBeforeDelete(grid, row, ref canDelete);

            if (row == grid.Rows.Fixed)

                canDelete = false;

        }

        public override void OnAfterDeleteRows(BaseGrid grid, int row)

        {

            // When no data rows remain, UpdateData runs before the totals are recomputed.
            if (grid.Rows.Count <= grid.Rows.Fixed)

                grid.UpdateData(true, null, null);



            try

            {

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                StartAggrate(true);

            }

            catch (Exception ex)

            { ex.ToString(); }

            finally

            {

                System.Windows.Forms.Cursor.Current = Cursors.Default;

            }

        }

        public override void OnAfterNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)

        {

            try

            {

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                StartAggrate(true);

            }

            catch (Exception ex)

            { ex.ToString(); }

            finally

            {

                System.Windows.Forms.Cursor.Current = Cursors.Default;

            }

        }

        public override void OnAfterNodeMoveUp(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)

        {

            try

            {

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                StartAggrate(true);

            }

            catch (Exception ex)

            { ex.ToString(); }

            finally

            {

                System.Windows.Forms.Cursor.Current = Cursors.Default;

            }

        }

        public override void OnAfterNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e)

        {

            try

            {

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                StartAggrate(true);

            }

            catch (Exception ex)

            { ex.ToString(); }

            finally

            {

                System.Windows.Forms.Cursor.Current = Cursors.Default;

            }

        }

        public override void OnAfterNodeInsertChild(BaseGrid grid, C1.Win.C1FlexGrid.Row row)

        {

            // Calls the base handler first, so the new child row exists before the totals are
            // recomputed.
            base.OnAfterNodeInsertChild(grid, row);



            try

            {

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

                StartAggrate(true);

            }

            catch (Exception ex)

            { ex.ToString(); }

            finally

            {

                System.Windows.Forms.Cursor.Current = Cursors.Default;

            }

        }

        public override void OnBeforeNodeUpgrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)

        {

            // These checks only ever set canDo to false, so a refusal from any check stands. Total
            // rows and freight rows cannot be promoted. Neither can rows whose tree code is 8 to
            // 11 characters long, because integer division of those lengths by 4 gives 2.
            if (Issum(grid.Rows[grid.Row]) || IsDriveFee(grid.Rows[grid.Row])) canDo = false;



            //2层子目存在

            if (grid.Rows[grid.Row][PrjStepGysCols.colTreeCode + grid.ColFixed].ToString().Length / 4 == 2) canDo = false;

        }

        public override void OnBeforeNodeDegrade(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)

        {

            // Total rows and freight rows cannot be demoted.
            if (Issum(grid.Rows[grid.Row]) || IsDriveFee(grid.Rows[grid.Row])) canDo = false;

        }

        public override void OnBeforeNodeInsertChild(BaseGrid grid, C1.Win.C1Command.ClickEventArgs e, ref bool canDo)

        {

            // Each failing check shows its own warning, so a row that fails more than one check
            // shows several message boxes. Any single failure cancels the insert.
            if (IshaveSelectprice_HXJ(grid.Rows[grid.Row]))

            {

                MessageBox.Show("套价节点不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                canDo = false;

            }

            if (IsDriveFee(grid.Rows[grid.Row]))

            {

                MessageBox.Show("运杂费行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                canDo = false;

            }

            if (Issum(grid.Rows[grid.Row]))

            {

                MessageBox.Show("合计行不能插入子节点！", "警告！", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                canDo = false;

            }

        }

    }

}
