/*
 * An abstract set base that supplies operators, null-tolerant static combinators and copy-based
 * operations on top of the abstract primitives that subclasses implement. Each instance operation
 * clones this set and edits the clone, so neither operand is modified. Clone needs a public
 * parameterless constructor on the runtime type. The static forms handle nulls: for union and
 * exclusive-or, a null side counts as empty, and both null gives null. Equality compares count and
 * membership, and the hash is a sum, so neither depends on enumeration order.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Types.Collections
{
    public abstract class Set<T> : ISet<T>
    {
        public abstract int Count { get; }
        public abstract bool IsEmpty { get; }
        public abstract IEnumerator<T> GetEnumerator();

        public abstract void Add(T item);
        public abstract void AddAll(ICollection<T> c);
        public abstract void Clear();
        public abstract bool Contains(T item);
        public abstract bool ContainsAll(ICollection<T> c);
        public abstract bool Remove(T item);
        public abstract bool RemoveAll(ICollection<T> c);
        public abstract void RetainAll(ICollection<T> c);

        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// The operators forward to the static methods, so they accept null operands.
        /// </summary>
        public static ISet<T> operator &(Set<T> a, Set<T> b)
        {
            return Intersect(a, b);
        }

        public static ISet<T> operator |(Set<T> a, Set<T> b)
        {
            return Union(a, b);
        }

        public static ISet<T> operator ^(Set<T> a, Set<T> b)
        {
            return ExclusiveOr(a, b);
        }

        public static ISet<T> operator -(Set<T> a, Set<T> b)
        {
            return Minus(a, b);
        }

        public static ISet<T> ExclusiveOr(Set<T> a, Set<T> b)
        {
            if (a == null && b == null)
            {
                return null;
            }

            if (a == null)
            {
                // The result is a copy of the other set, never the same instance, so editing it
                // leaves the operand untouched.
                return (ISet<T>)b.Clone();
            }

            if (b == null)
            {
                return (ISet<T>)a.Clone();
            }

            return a.ExclusiveOr(b);
        }

        public static ISet<T> Intersect(Set<T> a, Set<T> b)
        {
            if (a == null && b == null)
            {
                return null;
            }

            if (a != null)
            {
                return a.Intersect(b);
            }

            // With only a null, b.Intersect(null) clears its clone, so the result is an empty set
            // of b's type rather than null.
            return b.Intersect(a);
        }

        /// <summary>
        /// A null a gives null whatever b is. A null b gives a copy of a.
        /// </summary>
        public static ISet<T> Minus(Set<T> a, Set<T> b)
        {
            if (a != null)
            {
                return a.Minus(b);
            }

            return null;
        }

        public static ISet<T> Union(Set<T> a, Set<T> b)
        {
            if (a == null && b == null)
            {
                return null;
            }

            if (a == null)
            {
                return (ISet<T>)b.Clone();
            }

            if (b == null)
            {
                return (ISet<T>)a.Clone();
            }

            return a.Union(b);
        }

        public override bool Equals(object o)
        {
            // Counts are compared first, so one direction of the membership check is enough: with
            // equal counts, every item of o being in this set means the members are the same.
            if (o == null || !(o is Set<T>) || ((Set<T>)o).Count != Count)
            {
                return false;
            }

            foreach (var item in (Set<T>)o)
            {
                if (!Contains(item))
                {
                    return false;
                }
            }

            return true;
        }

        public override int GetHashCode()
        {            
            // Summing the hashes makes the result independent of order, matching Equals. The
            // unchecked addition lets overflow wrap, and null items add nothing.
            var hash = 0;

            foreach (var item in this)
            {
                if (item != null)
                {
                    hash = unchecked(hash + item.GetHashCode());
                }
            }

            return hash;
        }

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region ICloneable Members

        public virtual object Clone()
        {
            // Builds a fresh instance of the runtime type. A SortedSet, for example, is cloned
            // into a new SortedSet holding the same items.
            var set = (Set<T>)Activator.CreateInstance(GetType());

            set.AddAll(this);

            return set;
        }

        #endregion

        public void CopyTo(T[] array, int arrayIndex)
        {
            // Writes the items in enumeration order, advancing arrayIndex by one per item.
            foreach (var item in this)
            {
                array[arrayIndex++] = item;
            }
        }

        /// <summary>
        /// Xor operation: result contains elements that are contained in
        /// either of the two sets but not in both.
        /// </summary>
        public virtual ISet<T> ExclusiveOr(ISet<T> a)
        {
            // Toggles each item of the argument in a copy. For example, {1,2} xor {2,3}: the clone
            // {1,2} loses 2 and gains 3, giving {1,3}.
            var result = (ISet<T>)Clone();

            foreach (var item in a)
            {
                if (result.Contains(item))
                {
                    result.Remove(item);
                }
                else
                {
                    result.Add(item);
                }
            }

            return result;
        }

        /// <summary>
        /// Intersect operation: result contains elements contained in
        /// both sets.
        /// </summary>
        /// <param name="a">Right hand argument of the intersect operation.</param>
        public virtual ISet<T> Intersect(ISet<T> a)
        {
            var result = (ISet<T>)Clone();

            if (a != null)
            {
                result.RetainAll(a);
            }
            else
            {
                // A null argument is treated as the empty set, so the intersection is empty.
                result.Clear();
            }

            return result;
        }

        /// <summary>
        /// Difference operation: contents of the second set will be removed from
        /// the first set.
        /// </summary>
        /// <param name="a">second set</param>
        public virtual ISet<T> Minus(ISet<T> a)
        {
            var result = (ISet<T>)Clone();

            if (a != null)
            {
                // A null argument leaves the copy unchanged.
                result.RemoveAll(a);
            }

            return result;
        }

        /// <summary>
        /// Union operation: result contains all elements contained in
        /// either of two sets.
        /// </summary>
        public virtual ISet<T> Union(ISet<T> a)
        {
            var result = (ISet<T>)Clone();

            if (a != null)
            {
                result.AddAll(a);
            }

            return result;
        }
    }
}
