/*
 * Holds the invariant-culture number format, so numeric parsing and formatting do not depend on
 * the current culture.
 */
using System;
using System.Globalization;

namespace Agilent.Bioanalyzer.Analysis
{
    internal static class Helper
    {
        public static readonly IFormatProvider InvariantProvider = NumberFormatInfo.InvariantInfo;
    }
}
