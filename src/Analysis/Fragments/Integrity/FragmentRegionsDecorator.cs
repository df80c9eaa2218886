using System;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Fragments.Integrity
{
    /// <summary>
    /// The <c>FragmentRegionsDecorator</c> class provides retrieval methods
    /// used to calculate region boundaries.
    /// </summary>
    public class FragmentRegionsDecorator
    {
        private readonly FragmentCollection fragments;

        private readonly float preRegionStart;
        private readonly float markerRegionStart;
        private readonly float markerRegionEnd;
        private readonly float region5SEnd;
        private readonly float region16Sor18SStart;
        private readonly float region16Sor18SEnd;
        private readonly float region23Sor28SStart;
        private readonly float region23Sor28SEnd;
        private readonly float precursorRegionEnd;
        private readonly float postRegionEnd;

        public FragmentRegionsDecorator(
            float analysisStartTime, float analysisEndTime, FragmentCollection fragments)
        {
            if (fragments == null)
            {
                throw new ArgumentNullException("fragments");
            }

            // An empty or reversed analysis window is rejected; ToRegionPoints relies on the end
            // lying after the start.
            if (analysisEndTime <= analysisStartTime)
            {
                throw new ArgumentException("analysisEndTime must be greater than analysisStartTime");
            }

            this.fragments = fragments;
            preRegionStart = analysisStartTime;

            // Each matching fragment overwrites its slot, so when several fill the same slot the
            // one last in sorted order wins. A slot with no matching fragment keeps 0.
            foreach (var fragment in fragments)
            {
                switch (fragment.FragmentType)
                {
                    case FragmentTypeConstant.LowerMarker:
                        markerRegionStart = fragment.StartTime;
                        markerRegionEnd = fragment.EndTime;
                        break;
                    case FragmentTypeConstant.Region5S:
                        // The 5S region end and the precursor region end use the fragment's peak
                        // time, not its end time.
                        region5SEnd = fragment.PeakTime;
                        break;
                    case FragmentTypeConstant.Region16S:
                    case FragmentTypeConstant.Region18S:
                        // 16S and 18S fill one slot, just as 23S, 25S, 26S and 28S fill the
                        // other.
                        region16Sor18SStart = fragment.StartTime;
                        region16Sor18SEnd = fragment.EndTime;
                        break;
                    case FragmentTypeConstant.Region23S:
                    case FragmentTypeConstant.Region25S:
                    case FragmentTypeConstant.Region26S:
                    case FragmentTypeConstant.Region28S:
                        region23Sor28SStart = fragment.StartTime;
                        region23Sor28SEnd = fragment.EndTime;
                        break;
                    case FragmentTypeConstant.UpperMarker:
                        precursorRegionEnd = fragment.PeakTime;
                        break;
                }
            }

            postRegionEnd = analysisEndTime;
        }

        /// <summary>
        /// Retrieves the alignment points of the Bioanalyzer regions.
        /// </summary>
        /// <remarks>
        /// The element of the returned array are assorted as follows:
        /// <list type="table">
        ///   <listheader>
        ///     <term>Element position</term>
        ///     <description>Region point</description>
        ///   </listheader>
        ///   <item>
        ///     <term>0</term>
        ///     <description>Pre Region start</description>
        ///   </item>
        ///   <item>
        ///     <term>1</term>
        ///     <description>Lower Marker start</description>
        ///   </item>
        ///   <item>
        ///     <term>2</term>
        ///     <description>Lower Marker end</description>
        ///   </item>
        ///   <item>
        ///     <term>3</term>
        ///     <description>5S Region end</description>
        ///   </item>
        ///   <item>
        ///     <term>4</term>
        ///     <description>16S/18S Region start</description>
        ///   </item>
        ///   <item>
        ///     <term>5</term>
        ///     <description>16S/18S Region end</description>
        ///   </item>
        ///   <item>
        ///     <term>6</term>
        ///     <description>23S/28S Region start</description>
        ///   </item>
        ///   <item>
        ///     <term>7</term>
        ///     <description>23S/28S Region end</description>
        ///   </item>
        ///   <item>
        ///     <term>8</term>
        ///     <description>Precursor Region end</description>
        ///   </item>
        ///   <item>
        ///     <term>9</term>
        ///     <description>Post Region end</description>
        ///   </item>
        /// </list>
        /// Possibly empty regions use the end of the previous region as start time and end
        /// time, just like the Bioanalyzer does.
        /// </remarks>
        public float[] ToRegionPoints()
        {
            // Two passes keep the points non-decreasing. The forward pass raises each point to at
            // least the previous one, so a missing region collapses onto the previous end.
            // Example: start 10, end 60, lower marker 12 to 14, no 5S, 18S 40 to 45, 28S 50 to 58,
            // upper marker peak 65 gives 10, 12, 14, 14, 40, 45, 50, 58, 65, 60 after the forward
            // pass and 10, 12, 14, 14, 40, 45, 50, 58, 60, 60 after the backward pass.
            var regionPoints = new float[10];

            regionPoints[0] = preRegionStart;
            regionPoints[9] = postRegionEnd;

            regionPoints[1] = markerRegionStart;
            if (regionPoints[0] > regionPoints[1])
            {
                regionPoints[1] = regionPoints[0];
            }

            regionPoints[2] = markerRegionEnd;
            if (regionPoints[1] > regionPoints[2])
            {
                regionPoints[2] = regionPoints[1];
            }

            regionPoints[3] = region5SEnd;
            if (regionPoints[2] > regionPoints[3])
            {
                regionPoints[3] = regionPoints[2];
            }

            regionPoints[4] = region16Sor18SStart;
            if (regionPoints[3] > regionPoints[4])
            {
                regionPoints[4] = regionPoints[3];
            }

            regionPoints[5] = region16Sor18SEnd;
            if (regionPoints[4] > regionPoints[5])
            {
                regionPoints[5] = regionPoints[4];
            }

            regionPoints[6] = region23Sor28SStart;
            if (regionPoints[5] > regionPoints[6])
            {
                regionPoints[6] = regionPoints[5];
            }

            regionPoints[7] = region23Sor28SEnd;
            if(regionPoints[6] > regionPoints[7])
            {
                regionPoints[7] = regionPoints[6];
            }

            regionPoints[8] = precursorRegionEnd;
            if (regionPoints[7] > regionPoints[8])
            {
                regionPoints[8] = regionPoints[7];
            }

            // The backward pass lowers each point to at most the next, so none exceeds the
            // analysis end; because the end lies after the start, none falls below point 0. Points
            // 0 and 9 never change.
            if (regionPoints[8] > regionPoints[9])
            {
                regionPoints[8] = regionPoints[9];
            }

            if (regionPoints[7] > regionPoints[8])
            {
                regionPoints[7] = regionPoints[8];
            }

            if (regionPoints[6] > regionPoints[7])
            {
                regionPoints[6] = regionPoints[7];
            }

            if (regionPoints[5] > regionPoints[6])
            {
                regionPoints[5] = regionPoints[6];
            }

            if (regionPoints[4] > regionPoints[5])
            {
                regionPoints[4] = regionPoints[5];
            }

            if (regionPoints[3] > regionPoints[4])
            {
                regionPoints[3] = regionPoints[4];
            }

            if (regionPoints[2] > regionPoints[3])
            {
                regionPoints[2] = regionPoints[3];
            }

            if (regionPoints[1] > regionPoints[2])
            {
                regionPoints[1] = regionPoints[2];
            }

            return regionPoints;
        }

        public IFragment GetFirstFragmentOfTypes(params FragmentTypeConstant[] typeConstants)
        {
            return fragments.GetFirstFragmentOfTypes(typeConstants);
        }
    }
}
