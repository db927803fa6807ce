// Part of the maker's library "CommonCSharp", written for this build from its callers in
// 001_ZalbeRex (the extension-method form of Function's conversions and arithmetic).
namespace CommonCSharp
{
    /// <summary>
    /// The conversions and arithmetic of Function as extension methods, so that a cell value
    /// can be written as cell.Multi(price).Div(priceBase) or cell.ToDouble(0, false).
    /// (They are kept apart from Function so that Visual Basic, which imports Function as a
    /// module, still calls Function's methods with all their arguments.)
    /// </summary>
    public static class FunctionExtension
    {
        public static double ToDouble(this object value, double defaultValue, bool bThrow)
        {
            return Function.ToDouble(value, defaultValue, bThrow);
        }

        public static double Add(this double value, object addend)
        {
            return Function.Add(value, addend);
        }

        public static double Sub(this double value, object subtrahend)
        {
            return Function.Calc(value, Function.Operand(subtrahend), '-');
        }

        public static double Multi(this object value, object factor)
        {
            return Function.Multi(value, factor);
        }

        public static double Div(this object value, object divisor)
        {
            return Function.Div(value, divisor);
        }
    }
}
