/*
 * Java-style list calls as static forwards to IList<T>; contains uses the element's default
 * equality, and get throws for an index outside the list.
 */
using System.Collections.Generic;

namespace hi2txt.langx.util {
    public static class ListX {
        public static void add<T>(IList<T> list, T item) {
            list.Add(item);
        }

        public static bool contains<T>(IList<T> list, T item) {
            return list.Contains(item);
        }

        public static int size<T>(IList<T> list) {
            return list.Count;
        }

        public static T get<T>(IList<T> list, int index) {
            return list[index];
        }
    }
}
