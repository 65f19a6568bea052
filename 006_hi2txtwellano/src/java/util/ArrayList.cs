/*
 * A List<T> under a second name, with no members of its own.
 */
using System.Collections.Generic;

namespace hi2txt.java.util {
    public class ArrayList<T> : List<T> {
    }
}
