/*
 * Implements a set on top of a dictionary: the members are the keys, and every value is one shared
 * placeholder object. Subclasses must assign InternalDictionary in their constructor before any
 * other member is used, because every operation reads it. Add ignores duplicates. RetainAll first
 * collects the unwanted items in a separate set and removes them afterwards.
 */
using System.Collections;
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Types.Collections
{
    public abstract class DictionarySet<T> : Set<T>
    {
        protected DictionarySet()
        {
            // One placeholder per set is stored as every value; only the keys carry meaning.
            this.Placeholder = new object();
        }

        public override int Count
        {
            get { return InternalDictionary.Count; }
        }

        public override bool IsEmpty
        {
            get { return InternalDictionary.Count == 0; }
        }

        /// <summary>
        /// Null until a subclass assigns it.
        /// </summary>
        protected IDictionary<T, object> InternalDictionary { get; set; }

        protected object Placeholder { get; private set; }

        public override void Add(T item)
        {
            // The Contains check keeps Add silent on duplicates, because IDictionary.Add throws
            // ArgumentException for a key that is already present.
            if (Contains(item))
            {
                return;
            }

            InternalDictionary.Add(item, Placeholder);
        }

        /// <summary>
        /// Sealed, so every item passes through the overridable Add and its duplicate check.
        /// </summary>
        public sealed override void AddAll(ICollection<T> c)
        {
            foreach (var item in c)
            {
                Add(item);
            }
        }

        public override void Clear()
        {
            InternalDictionary.Clear();
        }

        public override bool Contains(T item)
        {
            return InternalDictionary.ContainsKey(item);
        }

        public override bool ContainsAll(ICollection<T> c)
        {
            foreach (var item in c)
            {
                if (!Contains(item))
                {
                    return false;
                }
            }

            return true;
        }

        public override IEnumerator<T> GetEnumerator()
        {
            return InternalDictionary.Keys.GetEnumerator();
        }

        public override bool Remove(T item)
        {
            var containedItem = Contains(item);

            if (containedItem)
            {
                InternalDictionary.Remove(item);
            }

            return containedItem;
        }

        public override bool RemoveAll(ICollection<T> c)
        {
            var changed = false;

            foreach (var item in c)
            {
                // Uses |= rather than a short-circuiting or, so every item is removed even after
                // the first successful removal.
                changed |= Remove(item);
            }

            return changed;
        }

        public override void RetainAll(ICollection<T> collection)
        {
            // The retained items are copied into a SortedSet for lookup, which orders keys with
            // the default comparer of T.
            Set<T> retainSet = new SortedSet<T>(collection);

            var removeSet = new SortedSet<T>();

            // Removals are gathered first, because removing from the dictionary while enumerating
            // its keys would invalidate the enumerator.
            foreach (var item in this)
            {
                if (!retainSet.Contains(item))
                {
                    removeSet.Add(item);
                }
            }

            this.RemoveAll(removeSet);
        }
    }
}
