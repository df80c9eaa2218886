/*
 * A set backed by a SortedList, so its members enumerate in ascending order under the default
 * comparer of T.
 */
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Types.Collections
{
    public class SortedSet<T> : DictionarySet<T>
    {
        public SortedSet()
        {
            InternalDictionary = new SortedList<T, object>();
        }

        public SortedSet(ICollection<T> initialValues)
            : this()
        {
            // Relies on this() having already assigned InternalDictionary before AddAll runs.
            AddAll(initialValues);
        }
    }
}
