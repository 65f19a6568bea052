using System;
using System.Collections.Generic;
using System.Linq;

namespace hi2txt.java.util {
    public static class Collections {
        /// <summary>
        /// Stable sort in natural order; strings compare by code unit.
        /// </summary>
        public static void sort<T>(List<T> list) {
            sort(list, typeof(T) == typeof(String) ? (IComparer<T>)StringComparer.Ordinal : Comparer<T>.Default);
        }

        /// <summary>
        /// Stable sort: equal elements keep their order.
        /// </summary>
        public static void sort<T>(List<T> list, IComparer<T> comparer) {
            List<T> sorted = list.OrderBy(item => item, comparer).ToList();
            list.Clear();
            list.AddRange(sorted);
        }
    }
}
