using Agilent.Bioanalyzer.Analysis.Types.Collections;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// A sorted collection of IPeak instances.
    /// If you add the collection, and one removed an element from it, be careful adding it again,
    /// because it it indexed by retention time. If the current retention time has changed in between removed and added,
    /// the element may be lost!
    /// </summary>
    public class SortedPeakCollection<T> : PeakCollection<T> where T : class, IPeak {
        /// <summary>
        /// Enumeration follows the set's order, not insertion order, and FindUserPeaks and the
        /// marker lookups depend on that order.
        /// </summary>
        private readonly Agilent.Bioanalyzer.Analysis.Types.Collections.SortedSet<T> container = new Agilent.Bioanalyzer.Analysis.Types.Collections.SortedSet<T>();

        /// <summary>
        /// Creates an empty collection.
        /// </summary>
        public SortedPeakCollection() {
            // empty c'tor
        }

        public SortedPeakCollection(ICollection<T> originalCollection) {
            // The peaks are filled in through AddAll, so the set's ordering applies to the initial
            // peaks too.
            container.AddAll(originalCollection);
        }

        protected override ICollection<T> Container {
            get { return container; }
        }

        /// <summary>
        /// Returning the sorted type keeps the results of AllOfType sorted as well.
        /// </summary>
        protected override PeakCollection<T> GetNewInstance() {
            return new SortedPeakCollection<T>();
        }
    }
}
