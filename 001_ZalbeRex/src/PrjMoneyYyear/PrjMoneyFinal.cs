namespace ZalbeRex.PrjMoneyYyear
{
    /// <summary>
    /// 水电项目(类型1)的工程总概算：与水利项目的 PrjMoneyFinalSL 为同一张表(PrjMoneyfinal)、
    /// 同名的存储过程(水电项目的数据库中装的是(SD)版本)，建设期贷款利息的迭代计算也相同，
    /// 所以直接沿用其全部行为。
    /// </summary>
    public class PrjMoneyFinal : PrjMoneyFinalSL
    {
        public PrjMoneyFinal()
            : base()
        {
        }
    }
}
