using System;
using System.Collections;
using System.Collections.Generic;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.Analysis.Types.Collections;
using Agilent.Bioanalyzer.DataContainer;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// This is a container class for IPeak instances.
    /// </summary>
    /// <typeparam name="T">Type of the contained peaks, implementing iPeak.</typeparam>
    public abstract class PeakCollection<T> : ICollection<T> where T : class, IPeak {

        /// <summary>
        /// Number of peaks in the collection.
        /// </summary>
        public Int32 Count {
            get { return Container.Count; }
        }

        /// <summary>
        /// The collection is always writable through Add, Remove and Clear.
        /// </summary>
        public Boolean IsReadOnly {
            get { return false; }
        }

        /// <summary>
        /// Sum of the area of the contained peaks.
        /// </summary>
        public Single TotalArea {
            get {
                Single areaSum = 0;
                // The areas are summed in float, and an empty collection gives 0.
                foreach(var peak in Container) {
                    areaSum += peak.Area;
                }
                return areaSum;
            }
        }

        /// <summary>
        /// Indexer, returns specific peak in collection, or null if index is smaller than 0 or not smaller than Count.
        /// </summary>
        public T this[Int32 index] {
            // Each call walks the container from the start, so indexing is linear and a loop over
            // indexes is quadratic. Negative or too-large indexes return null instead of throwing.
            get {
                var i = 0;
                foreach(var peak in Container) {
                    if(i == index) {
                        return peak;
                    }
                    i++;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets a new instance of a PeakCollection containing all peaks of the requested type.
        /// </summary>
        /// <param name="peakType">Peak typ(es) to be returned.</param>
        public PeakCollection<T> AllOfType(PeakType peakType) {
            // The result has the same concrete collection type, so results from a sorted
            // collection stay sorted. It holds the same peak references.
            PeakCollection<T> collection = GetNewInstance();
            foreach(T peak in Container) {
                if(peak.IsType(peakType)) {
                    collection.Add(peak);
                }
            }
            return collection;
        }

        /// <summary>
        /// Finds collection of any user peaks in range of 2 markers (calculated lower and upper markers).
        /// </summary>
        /// <param name="lookInLadder">If TRUE, only peaks of the PeakType.Ladder are considered as user peaks.</param>
        public PeakCollection<T> FindUserPeaks(Boolean lookInLadder) {
            PeakCollection<T> userPeaks = GetNewInstance();
            Boolean inLane = false;
            // The result depends on the container's order. Peaks before the first lower marker are
            // skipped, scanning stops at the first upper marker, and with no lower marker the
            // result is empty. System and sizing peaks are always left out.
            foreach (T peak in Container) {
                if (peak.IsLowerMarker) { //beginning of lane
                    inLane = true;
                } else if (peak.IsUpperMarker) { //end of lane
                    break;
                } else if (inLane && !(peak.IsType(PeakType.SystemPeak) || peak.IsType(PeakType.SizingPeak)) && (!lookInLadder || peak.IsType(PeakType.Ladder))) {
                    userPeaks.Add(peak);
                }
            }
            return userPeaks;
        }

        /// <summary>
        /// Calculates the lower marker in a list, considering calculated and manual lower markers.
        /// </summary>
        /// <exception cref="AnalysisException">Thrown if more than one calc's or more than one manuals are found.</exception>
        /// <returns>The manual lower marker, if no manual lower marker is found the calculated one is returned, if not either, null is returned.</returns>
        public T GetLowerMarker() {
            // A manual marker wins over a calculated one. Duplicate calculated markers are only
            // checked when no manual marker exists.
            PeakCollection<T> markers = AllOfType(PeakType.ManualLowerMarker);
            if (markers.Count > 1) {
                throw new AnalysisException("Multiple manual lower marker peaks found.");
                // else look for calc lower markers
            } else if (markers.Count == 0) {
                markers = AllOfType(PeakType.CalculatedLowerMarker);
                if (markers.Count > 1) {
                    throw new AnalysisException("Multiple calculated lower marker peaks found.");
                }
            }
            if (markers.Count != 0) {
                return markers[0];
            }
            return null;
        }

        /// <summary>
        /// Calculates the upper marker in a list, considering calculated and manual upper markers.
        /// </summary>
        /// <exception cref="AnalysisException">Thrown if more than one calc's or more than one manuals are found.</exception>
        /// <returns>The manual upper marker, if no manual upper marker is found the calculated one is returned, if not either, null is returned.</returns>
        public T GetUpperMarker() {
            // The same precedence applies as for the lower marker: manual first, then calculated,
            // and duplicates of the chosen kind throw.
            PeakCollection<T> markers = AllOfType(PeakType.ManualUpperMarker);
            if (markers.Count > 1) {
                throw new AnalysisException("Multiple manual upper marker peaks found.");
            }
            if (markers.Count == 0) {
                markers = AllOfType(PeakType.CalculatedUpperMarker);
                if (markers.Count > 1) {
                    throw new AnalysisException("Multiple calculated upper marker peaks found.");
                }
            }
            if (markers.Count != 0) {
                return markers[0];
            }
            return null;
        }

        public void Add(T item) {
            Container.Add(item);
        }

        public void Clear() {
            Container.Clear();
        }

        public bool Contains(T item) {
            return Container.Contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex) {
            Container.CopyTo(array, arrayIndex);
        }

        public bool Remove(T item) {
            return Container.Remove(item);
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }

        public IEnumerator<T> GetEnumerator() {
            // This wraps the container's non-generic enumerator and casts each element back to T.
            return new PeakCollectionEnumerator(Container.GetEnumerator());
        }

        /// <summary>
        /// Returns a instance of the instantiable collection implementation.
        /// </summary>
        protected abstract PeakCollection<T> GetNewInstance();

        /// <summary>
        /// The container of this collection (generic list or sorted/binary tree)
        /// </summary>
        protected abstract ICollection<T> Container { get; }

        #region Nested type: PeakCollectionEnumerator
        private class PeakCollectionEnumerator : IEnumerator<T> {
            private readonly IEnumerator enumerator;

            public PeakCollectionEnumerator(IEnumerator enumerator) {
                this.enumerator = enumerator;
            }

            #region IEnumerator<T> Members

            public T Current {
                get { return (T)enumerator.Current; }
            }

            object IEnumerator.Current {
                get { return enumerator.Current; }
            }

            public void Dispose() {
                GC.SuppressFinalize(this);
            }

            public bool MoveNext() {
                return enumerator.MoveNext();
            }

            public void Reset() {
                enumerator.Reset();
            }

            #endregion
        }
        #endregion
    }
}
