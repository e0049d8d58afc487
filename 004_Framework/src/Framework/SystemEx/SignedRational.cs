/*
 * A mutable pair of a signed int numerator and denominator that can be printed as text or
 * converted to double. Nothing reduces the fraction or normalises its sign, so 2/4 and -1/-2 stay
 * as given.
 */
namespace Framework.SystemEx
{
    public struct SignedRational
    {
        #region 構築
        public SignedRational(int numerator, int denominator)
            : this()
        {
            Numerator = numerator;
            Denominator = denominator;
        }
        #endregion
        #region メソッド
        #region ToString
        public override string ToString()
        {
            return this.ToString("/");
        }
        #endregion
        #region ToString
        public string ToString(string delimiter)
        {
            // With the default delimiter, new SignedRational(-3, 4) prints "-3/4".
            return this.Numerator + delimiter + this.Denominator;
        }
        #endregion
        #region ToDouble
        public double ToDouble()
        {
            // A zero denominator gives NaN instead of an infinity, so 5/0 and 0/0 both convert to
            // NaN.
            var isValid = this.Denominator != 0;
            double result;
            if (isValid)
            {
                // Both operands are widened first, so -3/4 gives -0.75 instead of integer
                // division's 0.
                result = (double)this.Numerator / (double)this.Denominator;
            }
            else
            {
                result = double.NaN;
            }
            return result;
        }
        #endregion
        #region operator
        public static explicit operator double(SignedRational value)
        {
            return value.ToDouble();
        }
        #endregion
        #endregion
        #region プロパティ
        public int Numerator;
        public int Denominator;
        #endregion
    }
}
