// Part of the maker's library "CommonCSharp", written for this build from its callers in
// 001_ZalbeRex (fee rules that compare RationSortID with these codes).
namespace CommonCSharp
{
    /// <summary>
    /// Ration-standard codes (RationSortID) that fee rules single out, as read from the callers:
    /// 李宁 goes with is2014 as 500 does everywhere else (水利建筑概预算定额[2002], the 2014
    /// rules); 婴姬姬 picks a 2013 fee table, taken to be 200, the 水电 2013 standard
    /// (07转换13 turns 100 into 200).
    /// </summary>
    public enum Ration_set
    {
        婴姬姬 = 200,
        李宁 = 500,
    }
}
