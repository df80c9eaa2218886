/*
 * Turns a Flag into an entry of an ErrorCollection. AddError and AddWarning each fix the severity
 * and call AddFlag, which passes the flag's code and description to ErrorCollection.Add along with
 * the persistence and the setpoint and result channels.
 */
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis
{
    /// <summary>
    /// Stores a <see cref="Flag"/> (code and description) as an error entry of a sample.
    /// </summary>
    public static class ErrorCollectionExtensions
    {
        public static void AddFlag(this ErrorCollection errors, Flag flag, SeverityConstant severity, bool persistent,
                                   ChannelIdConstant setpointChannel, ChannelIdConstant resultChannel)
        {
            errors.Add(flag.Code, flag.Description, severity, persistent, setpointChannel, resultChannel);
        }

        /// <summary>
        /// When the persistent argument is left out, the entry is added with persistent set to
        /// false.
        /// </summary>
        public static void AddError(this ErrorCollection errors, Flag flag, ChannelIdConstant setpointChannel,
                                    ChannelIdConstant resultChannel, bool persistent = false)
        {
            errors.AddFlag(flag, SeverityConstant.Severity_Error, persistent, setpointChannel, resultChannel);
        }

        public static void AddWarning(this ErrorCollection errors, Flag flag, ChannelIdConstant setpointChannel,
                                      ChannelIdConstant resultChannel, bool persistent = false)
        {
            // Same path as AddError, differing only in the severity passed to AddFlag.
            errors.AddFlag(flag, SeverityConstant.Severity_Warning, persistent, setpointChannel, resultChannel);
        }
    }
}
