namespace Framework.Extension
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Collections.Generic;
    using System.Linq;
    
    /// <summary>
    /// أدوات جانبية الى الحاويات[1]
    /// </summary>
    public static class ContainerExt
    {
        /// <summary>
        /// تمكنك من اضافة بنود الى مصفوفة بنود مميزة
        /// </summary>
        /// <typeparam name="TCollection">نوع المصفوفة</typeparam>
        /// <typeparam name="TItem">نوع العناصر</typeparam>
        /// <param name="list">قائمة</param>
        /// <param name="objects">عناصر</param>
        /// <param name="comparer">مقارن مخصص(قيمة فارغة تعني افتراضي)</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void AddRangeDistinct<TCollection, TItem>(this TCollection list, IEnumerable<TItem> objects, IEqualityComparer<TItem> comparer = null) where TCollection : ICollection<TItem>
        {
            // Distinct drops repeats inside objects, then Contains skips those already in list. A
            // null comparer means default equality. Each check scans list, so cost grows with both
            // sizes.
            objects.Distinct(comparer).ForEach(item => { if (!list.Contains(item, comparer)) list.Add(item); });
        }
    }
}
