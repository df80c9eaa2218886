using System.Collections.Generic;
using Agilent.Bioanalyzer.DataContainer;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// A collection of IPeak instances.
    /// </summary>
    public class SimplePeakCollection<T> : PeakCollection<T> where T : class, IPeak {
        /// <summary>
        /// A List keeps insertion order and allows duplicates; Remove drops only the first match.
        /// </summary>
        private readonly List<T> container = new List<T>();

        /// <summary>
        /// Creates an empty collection.
        /// </summary>
        public SimplePeakCollection() {
            // empty c'tor
        }

        protected override ICollection<T> Container {
            get { return container; }
        }

        protected override PeakCollection<T> GetNewInstance() {
            return new SimplePeakCollection<T>();
        }
    }
}
