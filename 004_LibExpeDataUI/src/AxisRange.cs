using System;
using System.Collections.Generic;
using System.Linq;

namespace LibExpeDataUI
{
    public struct AxisRange
    {
        public readonly double Minimum;
        public readonly double Maximum;

        public AxisRange(double min, double max)
        {
            Minimum = min;
            Maximum = max;
        }

        /// <summary>
        /// Throws on an empty sequence because Min() does. The sequence is enumerated several
        /// times, so it must yield the same values on each pass.
        /// </summary>
        public static AxisRange FromValues(IEnumerable<double> values)
        {
            // Compute min, max and range of values
            var min = values.Min();
            var max = values.Max();
            var range = max - min;

            // Depending on the calculated range, use its order of magnitude as the "unit" value to represent on the axis
            if(Math.Abs(range) < 1.0e-6) return new AxisRange(values.Min()-0.5, values.Max()+0.5);
            var magnitude = MathUtils.OrderOfMagnitude(range);

            var lower = MathUtils.FloorToPrecision(values.Min(), magnitude);
            var upper = MathUtils.CeilingToPrecision(values.Max(), magnitude);

            // When a rounded bound lands on the data extreme, it is pushed one more step outward
            // so no value sits on the axis edge.
            if (Math.Abs(lower - min) < 1.0e-6) lower -= magnitude;
            if (Math.Abs(upper - max) < 1.0e-6) upper += magnitude;

            return new AxisRange(lower, upper);
        }   
    }
}
