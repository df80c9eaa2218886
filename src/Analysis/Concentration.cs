using System;

namespace Agilent.Bioanalyzer.Analysis
{
    public static class Concentration
    {
        /// <summary>
        /// Find sample concentration by comparing area to known reference concentration and area.
        /// </summary>
        public static float Calculate(float area, float refConcentration, float refArea)
        {
            // The reference area is a divisor, so it must be positive; a zero or negative sample
            // area yields 0 rather than a negative concentration.
            if (refArea <= 0) throw new ArgumentOutOfRangeException("refArea");
            if (area <= 0) return 0;
            // Linear scaling: area 50 against reference 100 units at area 200 gives 25 units.
            return area*refConcentration/refArea;
        }
    }
}
