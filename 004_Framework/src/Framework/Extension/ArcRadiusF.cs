using System;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.CompilerServices;


namespace Framework.Extension
{
    /// <summary>
    /// 갯수는 4개로 고정시킨다.
    /// 만약 타입이 변경되서 갯수가 변하더라도 이전 버전과 호환되게 만든다.
    /// </summary>
    public struct ArcRadiusF : IEquatable<ArcRadiusF>
    {
        /// <summary>
        /// Every path that writes these four fields (constructors and setters) clamps negatives to
        /// 0, so a stored radius is never below zero. NaN is not less than zero, so it passes the
        /// clamp unchanged. A default(ArcRadiusF) has all four at 0 and equals Empty.
        /// </summary>
        private float m_leftBottom;
        private float m_leftTop;
        private float m_rightBottom;
        private float m_rightTop;

        /// <summary>
        /// ArcRadiusF.Empty표기하는 ArcRadiusF 클래스의 정적인 읽기 전용 필드를 나타냅니다.
        /// </summary>
        public static readonly ArcRadiusF Empty = new ArcRadiusF(0);

        /// <summary>
        /// 모든 반지름이 0인지 여부를 반환합니다.
        /// </summary>
        public bool IsEmpty
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // All yields -1 whenever the corners differ, so this is true only when all four
                // radii are 0. For example, radii 0,0,0,3 give -1 here and IsEmpty is false.
                return All.Equals(0f);
            }
        }

        /// <summary>
        /// 모든 반지름이 같은경우 그 값을, 아니면 -1을 반환한다.
        /// set ->  모든 반지름을 같은 값으로 설정한다.  Left_T, Right_T, Left_B, Right_B
        /// </summary>
        public float All
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // The -1 marker cannot be mistaken for a real radius, because stored radii are
                // never negative.
                if (!IsSameArc())
                {

                    return -1;
                }

                // Any corner would do here, since IsSameArc has just confirmed all four are equal.
                return RightBottom;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {

                // The clamp runs before the shared assignment, so All = -5 sets all four corners
                // to 0.
                if (value < 0) value = 0;

                RightBottom = LeftBottom = RightTop = LeftTop = value;
            }
        }

        public float LeftTop
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return m_leftTop;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (value < 0) value = 0;
                m_leftTop = value;
            }
        }

        public float RightTop
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return m_rightTop;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (value < 0) value = 0;
                m_rightTop = value;
            }
        }

        public float LeftBottom
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return m_leftBottom;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (value < 0) value = 0;
                m_leftBottom = value;
            }
        }

        public float RightBottom
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return m_rightBottom;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (value < 0) value = 0;
                m_rightBottom = value;
            }
        }

        /// <summary>
        /// ArcRadiusF::ArcRadiusF를 초기화합니다. 
        /// </summary>
        /// <param name="radiusLength">언제나 양수여야 합니다.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public ArcRadiusF(float radiusLength)
        {
            if (radiusLength < 0)
            {
                radiusLength = 0;
            }

            m_rightBottom = m_rightTop = m_leftBottom = m_leftTop = radiusLength;
        }

        /// <summary>
        /// ArcRadiusF::ArcRadiusF를 초기화합니다. 
        /// </summary>
        /// <param name="leftTop">0이상의 양수여야 합니다.</param>
        /// <param name="rightTop">RightTop</param>
        /// <param name="leftBottom">LeftBottom</param>
        /// <param name="rightBottom">RightBottom</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public ArcRadiusF(float leftTop, float rightTop, float leftBottom, float rightBottom)
        {
            // Each argument is clamped on its own. (-1, 2, 3, 4) becomes LeftTop 0, RightTop 2,
            // LeftBottom 3, RightBottom 4.
            m_rightBottom = rightBottom < 0 ? 0 : rightBottom;
            m_rightTop = rightTop < 0 ? 0 : rightTop;
            m_leftBottom = leftBottom < 0 ? 0 : leftBottom;
            m_leftTop = leftTop < 0 ? 0 : leftTop;
        }
              
        /// <summary>
        ///  현재 인스턴스가 지정된 개체와 같은신지 여부를 나타내는 값을 반환합니다.
        /// </summary>
        /// <param name="obj">main object</param>
        /// <returns>같으면 true ,아니면 false.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Equals(object obj)
        {
            // The type test comes before the unbox, so null or any other type returns false
            // instead of throwing.
            return (obj is ArcRadiusF) && Equals((ArcRadiusF)obj);
        }

        /// <summary>
        /// 현재 객체의 해시 코드를 반환합니다. 
        /// </summary>
        /// <returns>현재 객체에 대한 해시 코드입니다.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override int GetHashCode()
        {
            // Unchecked lets the multiply by 397 wrap on overflow. The hash reads the same four
            // values that Equals compares, so equal instances hash alike.
            unchecked
            {
                var hashCode = RightBottom.GetHashCode();
                hashCode = (hashCode * 397) ^ RightTop.GetHashCode();
                hashCode = (hashCode * 397) ^ LeftBottom.GetHashCode();
                hashCode = (hashCode * 397) ^ LeftTop.GetHashCode();
                return hashCode;
            }
        }

        /// <summary>
        /// 반경들이 왼위, 오우, 오아, 왼아가 모두 같은 반경인지 여부를 반환합니다.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool IsSameArc()
        {
            var right = RightBottom;
            return right.Equals(LeftBottom) && right.Equals(RightTop) && right.Equals(LeftTop);
        }


        /// <summary>
        /// 두 객체가 같은지 여부를 나타내는 값을 반환합니다.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="p2"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator ==(ArcRadiusF p1, ArcRadiusF p2)
        {
            return p1.LeftTop.Equals(p2.LeftTop) &&
                p1.RightTop.Equals(p2.RightTop) &&
                p1.LeftBottom.Equals(p2.LeftBottom) &&
                p1.RightBottom.Equals(p2.RightBottom);
        }

        /// <summary>
        /// 두 객체가 같지 않은지 여부를 나타내는 값을 반환합니다.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="p2"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool operator !=(ArcRadiusF p1, ArcRadiusF p2)
        {
            return !(p1 == p2);
        }

        /// <summary>
        /// 오브젝트를 문자열로 변환하여 반환합니다.
        /// </summary>
        /// <returns>문자열</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "{{LeftTop={0}, RightTop={1}, LeftBottom={2}, RightBottom={3}}}", LeftTop, RightTop, LeftBottom, RightBottom);
        }

        /// <summary>
        /// 이 점이 지정된 점과 같은지 여부를 나타내는 값을 반환합니다.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Equals(ArcRadiusF other)
        {
            // Reading the fields gives the same result as the property comparison in ==, because
            // the getters return the fields unchanged.
            return m_leftBottom.Equals(other.m_leftBottom) && m_rightBottom.Equals(other.m_rightBottom) && m_leftTop.Equals(other.m_leftTop) && m_rightTop.Equals(other.m_rightTop);
        }

        /// <summary>
        /// 문자열을 ArcRadiusF로 ArcRadiusF를 문자열로 converting
        /// </summary>
        public class Converter : ExpandableObjectConverter
        {
            /// <summary>
            /// 지정된 소스 형식의 인스턴스를 변환하는 데 문자열을 사용할 수 있는지 확인합니다.
            /// </summary>
            /// <param name="context">문맥</param>
            /// <param name="sourceType">The type</param>
            /// <returns>인스턴스를 변환하는 데 문자열을 사용할 수 있으면 true이고, 그렇지 않으면 false입니다.</returns>
            [MethodImpl(MethodImplOptions.NoInlining)]
            public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            {
                if (sourceType == typeof(string))
                    return true;
                else
                    return base.CanConvertFrom(context, sourceType);
            }

            /// <summary>
            /// 문자열에서 변환합니다.
            /// </summary>
            /// <param name="context"></param>
            /// <param name="culture"></param>
            /// <param name="value"></param>
            /// <returns></returns>
            [MethodImpl(MethodImplOptions.NoInlining)]
            public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
            {
                if (value != null)
                {
                    // A non-string value makes the cast null and Split throw. That exception, and
                    // any parse failure, is swallowed here, and control falls through to the base
                    // converter.
                    try
                    {
                        // Empty entries are dropped, so "1,,2,3,4" still counts as four values.
                        // Convert.ToSingle tolerates surrounding spaces, so "1, 2, 3, 4" parses as
                        // well.
                        string[] elements = (value as string).Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        // The order is LeftTop, RightTop, LeftBottom, RightBottom, matching the
                        // constructor and ConvertTo. "4,4,0,0" rounds only the top corners. The
                        // invariant culture keeps '.' as the decimal mark, so commas stay free to
                        // act as the separator.
                        if (elements != null && elements.Length == 4)
                        {
                            // 지정 가능한 위치는 4개다.  왼쪽위, 오른쪽위, 왼쪽아래, 오른쪽아래
                            return new ArcRadiusF(
                                Convert.ToSingle(elements[0], CultureInfo.InvariantCulture),
                                Convert.ToSingle(elements[1], CultureInfo.InvariantCulture),
                                Convert.ToSingle(elements[2], CultureInfo.InvariantCulture),
                                Convert.ToSingle(elements[3], CultureInfo.InvariantCulture));
                        }
                        
                    }
                    catch
                    {
                    }
                }

                // This path is reached for null, a wrong element count, or unparsable text. The
                // base TypeConverter cannot read a string and reports that by throwing.
                return base.ConvertFrom(context, culture, value);
            }

            /// <summary>
            /// 다른 곳으로 변환 가능한지. string은 예외, 
            /// </summary>
            /// <param name="context"></param>
            /// <param name="destinationType">The requested type</param>
            /// <returns>other_(exclude string)</returns>
            [MethodImpl(MethodImplOptions.NoInlining)]
            public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
            {
                if (destinationType == typeof(string))
                    return true;
                else
                    return base.CanConvertTo(context, destinationType);
            }

            /// <summary>
            /// Converts the specified value
            /// object to the specified type.
            /// </summary>
            /// <param name="context">The context.</param>
            /// <param name="culture">The culture.</param>
            /// <param name="value">The info.</param>
            /// <param name="destinationType">Type of the destination.</param>
            /// <returns></returns>
            [MethodImpl(MethodImplOptions.NoInlining)]
            public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
                ArcRadiusF? info = value as ArcRadiusF?;
                if (info.HasValue)
                {
                    // Output always uses the invariant culture, whatever culture is passed, so the
                    // text round-trips through ConvertFrom. Radii 4,4,0,0 produce "4,4,0,0".
                    return string.Join(",", new string[]{
                        Convert.ToString(info.Value.LeftTop, CultureInfo.InvariantCulture),
                        Convert.ToString(info.Value.RightTop, CultureInfo.InvariantCulture),
                        Convert.ToString(info.Value.LeftBottom, CultureInfo.InvariantCulture),
                        Convert.ToString(info.Value.RightBottom, CultureInfo.InvariantCulture)
                    });
                }

                // This handles values that are not an ArcRadiusF.
                return base.ConvertTo(context, culture, value, destinationType);
            }
        }
    }
}
