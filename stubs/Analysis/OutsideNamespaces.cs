// Stand-in for the outside libraries whose namespaces the analysis files import without using any of their types
// (VDT_StandardCurveNET.cs, VDT_CalculateNoiseNET.cs, VDT_LadderBasedConcentration.cs): the namespaces only.
// Compiled into the analysis assembly (src/Analysis/Analysis.csproj).
namespace Agilent.Bioanalyzer.BaseTypes { }

namespace Agilent.Bioanalyzer.Common { }

namespace Agilent.Bioanalyzer.LoggingTrace { }

namespace Agilent.Bioanalyzer.DataContainer.AlignPoints { }
