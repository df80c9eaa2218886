/*
 * Typed list of analysis samples with no behaviour beyond the base collection.
 */
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    public class SampleCollection : Collection<Sample>
    {
    }
}
