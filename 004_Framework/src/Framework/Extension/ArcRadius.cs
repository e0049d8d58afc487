/*
 * Holds four non-negative integer corner radii, and every setter and constructor clamps negative
 * input to zero. All reads and writes the corners together and reports -1 when they differ;
 * IsEmpty builds on it. Equality and hashing use all four fields, and an implicit conversion
 * widens the value to the float variant. The nested Converter parses a four-part string into a
 * value and formats a value back to text, taking its separators from the localization string
 * table.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using Localization;

namespace Framework.Extension
{

	public partial struct ArcRadius : IEquatable<ArcRadius>
	{
		/// <summary>
		/// Set by the static constructor to zero on every corner, the same as the struct's default
		/// value.
		/// </summary>
		public static readonly ArcRadius Empty;

		private int leftTop;

		private int rightTop;

		private int leftBottom;

		private int rightBottom;

		public bool IsEmpty {
			get {
				// True only when all four corners are zero; differing corners make All return -1,
				// so IsEmpty is false.
				return All.Equals(0);
			}
		}

		public int All {
			get {
				// For example, corners 5,5,5,5 give 5 and corners 5,5,5,3 give -1. No stored
				// corner can be -1, because the setters clamp to zero.
				if (AreAllCornersEqual())
				{
					return RightBottom;
				}
				return -1;
			}
			set
			{
				// For example, All = -4 stores 0 in every corner.
				if (value < 0)
				{
					value = 0;
				}
				// Writes through the individual property setters, right-bottom first.
				LeftTop = (RightTop = (LeftBottom = (RightBottom = value)));
			}
		}

		public int LeftTop {
			get {
				return leftTop;
			}
			set
			{
				if (value < 0)
				{
					value = 0;
				}
				leftTop = value;
			}
		}

		public int RightTop {
			get {
				return rightTop;
			}
			set
			{
				if (value < 0)
				{
					value = 0;
				}
				rightTop = value;
			}
		}

		public int LeftBottom {
			get {
				return leftBottom;
			}
			set
			{
				if (value < 0)
				{
					value = 0;
				}
				leftBottom = value;
			}
		}

		public int RightBottom {
			get {
				return rightBottom;
			}
			set
			{
				if (value < 0)
				{
					value = 0;
				}
				rightBottom = value;
			}
		}

		public ArcRadius(int radiusLength)
		{
			// Negative lengths become 0, so new ArcRadius(-3) equals Empty.
			if (radiusLength < 0)
			{
				radiusLength = 0;
			}
			leftTop = radiusLength;
			leftBottom = radiusLength;
			rightTop = radiusLength;
			rightBottom = radiusLength;
		}

		/// <summary>
		/// The argument order is left-top, right-top, left-bottom, right-bottom, the same order
		/// ToString and the converter use. Each value is clamped on its own.
		/// </summary>
		public ArcRadius(int leftTop, int rightTop, int leftBottom, int rightBottom)
		{
			this.rightBottom = ((rightBottom < 0) ? 0 : rightBottom);
			this.rightTop = ((rightTop < 0) ? 0 : rightTop);
			this.leftBottom = ((leftBottom < 0) ? 0 : leftBottom);
			this.leftTop = ((leftTop < 0) ? 0 : leftTop);
		}

		public override bool Equals(object obj)
		{
			// Null and boxed values of other types compare unequal; only a boxed ArcRadius reaches
			// the field-by-field comparison.
			return (obj != null && obj is ArcRadius) ? Equals((ArcRadius)obj) : false;
		}

		public override int GetHashCode()
		{
			// Multiplying by 397 between the XORs makes corner position matter, so 1,0,0,0 and
			// 0,0,0,1 usually hash differently.
			return ((rightBottom.GetHashCode() * 397
				^ rightTop.GetHashCode()) * 397
				^ leftBottom.GetHashCode()) * 397
				^ leftTop.GetHashCode();
		}

		public static implicit operator ArcRadiusF(ArcRadius arcRadius)
		{
			return new ArcRadiusF((float)arcRadius.LeftTop, (float)arcRadius.RightTop, (float)arcRadius.LeftBottom, (float)arcRadius.RightBottom);
		}

		private bool AreAllCornersEqual()
		{
			if (RightBottom == RightTop && RightBottom == LeftBottom)
			{
				return RightBottom == LeftTop;
			}
			return false;
		}

		/// <summary>
		/// Gives the same result as Equals(ArcRadius), but checks the corners in a different order.
		/// </summary>
		public static bool operator ==(ArcRadius p1, ArcRadius p2)
		{
			if (p1.RightTop != p2.RightTop)
			{
				return false;
			}
			if (p1.RightBottom != p2.RightBottom)
			{
				return false;
			}
			if (p1.LeftBottom != p2.LeftBottom)
			{
				return false;
			}
			return p1.LeftTop == p2.LeftTop;
		}

		public static bool operator !=(ArcRadius p1, ArcRadius p2)
		{
			return !(p1 == p2);
		}

		public override string ToString()
		{
			// Uses the invariant culture; the format pattern comes from the string table and
			// receives the corners in constructor order.
			return string.Format(CultureInfo.InvariantCulture, StringLookup.GetString(3888), LeftTop, RightTop, LeftBottom, RightBottom);
		}

		public bool Equals(ArcRadius other)
		{
			return rightBottom == other.rightBottom
				&& rightTop == other.rightTop
				&& leftBottom == other.leftBottom
				&& leftTop == other.leftTop;
		}

		static ArcRadius()
		{
			Empty = new ArcRadius(0);
		}

		public partial class Converter : ExpandableObjectConverter
		{
			public Converter()
			{
			}

			public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
			{
				return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
			}

			public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
			{
				string text = value as string;
				if (text != null)
				{
					try
					{
						// Splits on each character of the looked-up string and drops empty
						// entries, so repeated separators add no extra parts.
						string[] parts = text.Split(StringLookup.GetString(1742).ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
						// Only exactly four parts are parsed. Any other count, or a part that
						// Convert.ToInt32 rejects, falls through to the base converter because the
						// catch swallows the error.
						if (parts.Length == 4)
						{
							return new ArcRadius(Convert.ToInt32(parts[0], CultureInfo.InvariantCulture), Convert.ToInt32(parts[1], CultureInfo.InvariantCulture), Convert.ToInt32(parts[2], CultureInfo.InvariantCulture), Convert.ToInt32(parts[3], CultureInfo.InvariantCulture));
						}
					}
					catch
					{
					}
				}
				return base.ConvertFrom(context, culture, value);
			}

			public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
			{
				return destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
			}

			public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
			{
				// Yields no value for null or for anything that is not a boxed ArcRadius.
				ArcRadius? arcRadius = value as ArcRadius?;
				if (!arcRadius.HasValue)
				{
					return base.ConvertTo(context, culture, value, destinationType);
				}
				// Looked up under a different key from the split characters in ConvertFrom. An
				// ArcRadius always becomes a joined string here, whatever destinationType is.
				string separator = StringLookup.GetString(8124);
				string[] parts = new string[4];
				parts[0] = Convert.ToString(arcRadius.Value.LeftTop, CultureInfo.InvariantCulture);
				parts[1] = Convert.ToString(arcRadius.Value.RightTop, CultureInfo.InvariantCulture);
				parts[2] = Convert.ToString(arcRadius.Value.LeftBottom, CultureInfo.InvariantCulture);
				parts[3] = Convert.ToString(arcRadius.Value.RightBottom, CultureInfo.InvariantCulture);
				return string.Join(separator, parts);
			}
		}
	}
}
