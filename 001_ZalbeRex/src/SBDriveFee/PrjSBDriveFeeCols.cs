/*
 * Holds a fixed column layout as static read-only integer positions, numbered 0 through 15 with no
 * gaps or repeats, so other code can refer to columns by name instead of bare indices.
 */
namespace ZalbeRex.SBDriveFee
{
    /// <summary>
    /// 查询字段
    /// </summary>
    public class PrjSBDriveFeeCols
    {
        /// <summary>
        /// Positions start at zero, so each value is an offset into the column order, not a count.
        /// </summary>
        public static readonly int colSBDriveID = 0;            /*序号*/
        public static readonly int colSBUserCode = 1;           /*司机代码*/
        public static readonly int colSBName = 2;               /*姓名*/
        public static readonly int colSBtype = 3;               /*车型*/
        public static readonly int colSBFrom = 4;               /*司机来源*/
        public static readonly int colSBTrainlength = 5;        /*车长*/
        public static readonly int colSBCarlength = 6;          /*挂长*/
        public static readonly int coldSBCarAndTrain = 7;       /*挂车总长*/
        public static readonly int colSBDriveBXFee = 8;         /*驾驶保险*/
        public static readonly int colSBBuyBGFee = 9;           /*购车报告*/
        public static readonly int colSBBigAddFee = 10;          /*大连途中*/
        public static readonly int colSBnumforFee = 11;         /*总长计算用*/
        public static readonly int colSBAllFee = 12;            /*其他费用*/
        public static readonly int ColSBisByhand = 13;
        public static readonly int colSBFeeformula = 14;        /*佣金计算公式*/
        /// <summary>
        /// The highest position is 15, giving sixteen columns, so a new column takes 16.
        /// </summary>
        public static readonly int colSBfeeOther = 15;
    }
} 
