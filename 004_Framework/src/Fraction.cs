/// <summary>
/// Represents rational number - a number represented by the ratio or 
/// fraction of two integer numbers. It could be converted into floating-point
/// raw quantity without any loss.
/// This class used in cases where some special precision required, such as 
/// in Midi tempo and Video frame rate.
/// </summary>
struct Fraction
{
    /// <summary>
    /// Creates new instance of this class.
    /// </summary>
    /// <param name="numerator">First value</param>
    /// <param name="denominator">Second value</param>
    public Fraction(uint numerator, uint denominator)
    {
        this = new Fraction();
        this.Numerator = numerator;
        this.Denominator = denominator;
    }

    public override string ToString()
    {
        return Format("{0}/{1}");
    }
    public string Format(string format)
    {
        return string.Format(format, Numerator, Denominator);
    }

    /// <summary>
    /// Converts Value object into floating-point value.
    /// </summary>
    public double ComputeValue()
    {
        double value = 0;
        if (Denominator != 0)
        {
            // Casting before dividing keeps the fractional part. For example, 30000/1001 gives
            // about 29.97 instead of 29.
            value = (double)this.Numerator / this.Denominator;
        }
        else
        {
            // A zero denominator, including 0/0, yields NaN instead of throwing.
            value = double.NaN;
        }
        return value;
    }

    /// <summary>
    /// This gives the same result as ComputeValue, so a zero denominator converts to NaN.
    /// </summary>
    public static explicit operator double(Fraction fraction)
    {
        return fraction.ComputeValue();
    }

    public uint Numerator;
    public uint Denominator;
};
