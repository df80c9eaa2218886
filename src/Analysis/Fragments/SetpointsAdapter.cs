using System;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    /// <summary>
    /// The <c>SetpointsAdapter</c> class adapts a <see cref="FragmentSelectionSetpoint" />
    /// instance to the <see cref="IPeakSelectionSettings" /> interface.
    /// The adaption is done with a <see langword="private" /> instance
    /// variable and the constructor parameter. An instance can be used once;
    /// for each new evaluation of <see cref="PeakFragmentConverter" />, a new
    /// <c>SetpointsAdapter</c> instance should be instantiated.
    /// </summary>
    public class SetpointsAdapter : IPeakSelectionSettings
    {
        /// <summary>
        /// Never null after construction; every property below reads it on each access, so changes
        /// to the setpoint show through.
        /// </summary>
        private readonly FragmentSelectionSetpoint fragmentSelectionSetpoint;
        private readonly ChannelIdConstant resultChannel;
        
        /// <summary>
        /// Creates a new instance of the <c>SetpointsAdapter</c> class.
        /// </summary>
        /// <param name="resultChannel">
        /// The channel ID of the PA result file being processed.
        /// </param>
        /// <param name="fragmentSelectionSetpoint">
        /// The <see cref="FragmentSelectionSetpoint" /> instance to be adapted.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// If <see paramref="fragmentSelectionSetpoint"/> is <see langword="null" />.
        /// </exception>
        public SetpointsAdapter(ChannelIdConstant resultChannel, FragmentSelectionSetpoint fragmentSelectionSetpoint)
        {
            if (fragmentSelectionSetpoint == null)
            {
                throw new ArgumentNullException("fragmentSelectionSetpoint");
            }

            this.fragmentSelectionSetpoint = fragmentSelectionSetpoint;
            this.resultChannel = resultChannel;
        }

        /// <summary>
        /// A, B and C are passed through as stored; nothing here scales or checks them.
        /// </summary>
        public float A
        {
            get { return fragmentSelectionSetpoint.LowerMarkerFactor; }
        }

        public float B
        {
            get { return fragmentSelectionSetpoint.PreFragmentFactor; }
        }

        public float C
        {
            get { return fragmentSelectionSetpoint.Offset; }
        }

        public int Color
        {
            get { return fragmentSelectionSetpoint.Color; }
        }

        public bool CopyToResults
        {
            get
            {
                var copyOnlyIfResultChannelIs = fragmentSelectionSetpoint.CopyOnlyIfResultChannelIs;

                // An empty restriction list means the fragment is copied for every result channel.
                if (copyOnlyIfResultChannelIs.Length == 0)
                {
                    return true;
                }

                const char SEPARATOR = ',';

                // Entries are comma separated and trimmed, then parsed as ChannelIdConstant names;
                // an entry that names no member makes Enum.Parse throw ArgumentException.
                foreach (var channelName in copyOnlyIfResultChannelIs.Split(SEPARATOR))
                {
                    var channelId = (ChannelIdConstant)Enum.Parse(typeof (ChannelIdConstant), channelName.Trim());

                    // The first entry matching the result channel returns true; false only when no
                    // entry matches.
                    if (channelId == resultChannel)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        public FragmentTypeConstant FragmentType
        {
            get { return fragmentSelectionSetpoint.FragmentType; }
        }

        public float LowerBound
        {
            get { return fragmentSelectionSetpoint.LowerBound; }
        }

        public string Name
        {
            get { return fragmentSelectionSetpoint.FragmentName; }
        }

        public float Sigma
        {
            get { return fragmentSelectionSetpoint.Sigma; }
        }

        public float UpperBound
        {
            get { return fragmentSelectionSetpoint.UpperBound; }
        }

        /// <summary>
        /// Leaves the setpoint untouched, so A, B, C, Sigma and the bounds keep returning the
        /// stored setpoint values after this call.
        /// </summary>
        public void Init(float a, float b, float c, float sigma, float lowerBound, float upperBound)
        {
            // Ignore this call because we do not want to modify the setpoints
        }
    }
}
