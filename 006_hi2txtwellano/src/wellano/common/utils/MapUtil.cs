/*
 * Dictionary lookup extension that yields null instead of throwing when the key is null or not
 * present.
 */
using hi2txt.wellano.common.utils;
using System.Collections.Generic;

namespace hi2txt.wellano.common.utils {
    static class MapUtil {
        public static U get<T, U>(this IDictionary<T, U> map, T key) where U : class {
            if (key == null || !map.ContainsKey(key)) {
                return null;
            }
            return map[key];
        }
    }
}
