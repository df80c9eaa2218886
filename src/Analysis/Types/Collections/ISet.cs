using System;
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Types.Collections
{
    /// <summary>
    /// A collection without duplicates, with the set operations of <see cref="Set{T}"/>.
    /// </summary>
    public interface ISet<T> : ICollection<T>, ICloneable
    {
        bool IsEmpty { get; }

        void AddAll(ICollection<T> c);

        bool ContainsAll(ICollection<T> c);

        bool RemoveAll(ICollection<T> c);

        void RetainAll(ICollection<T> c);

        ISet<T> ExclusiveOr(ISet<T> a);

        ISet<T> Intersect(ISet<T> a);

        ISet<T> Minus(ISet<T> a);

        ISet<T> Union(ISet<T> a);
    }
}
