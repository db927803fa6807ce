namespace ZalbeRex.Function
{
    /// <summary>
    /// 树形汇总的内置算法：TreeFunction.AggreteNode 按此选择父节点的汇总方式。
    /// </summary>
    public enum AggreteFunctionDefine
    {
        /// <summary>
        /// 父节点 = 子节点该列之和
        /// </summary>
        Sum = 0,
        /// <summary>
        /// 父节点 = Σ(子节点该列 × 子节点比例列 / 100)
        /// </summary>
        PercentSum = 1
    }
}
