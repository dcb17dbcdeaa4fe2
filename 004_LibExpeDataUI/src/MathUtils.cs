/*
 * Snaps a value to a decimal grid whose step is the power of ten at or below the precision
 * argument; the three public methods differ only in the function handed to AdjustToPrecision.
 */
using System;

namespace LibExpeDataUI {
    public class MathUtils {
        public static double CeilingToPrecision(double input, double precision) {
            return AdjustToPrecision(input, precision, Math.Ceiling);
        }

        public static double FloorToPrecision(double input, double precision) {
            return AdjustToPrecision(input, precision, Math.Floor);
        }

        public static double RoundToPrecision(double input, double precision) {
            return AdjustToPrecision(input, precision, Math.Round);
        }

        public static double OrderOfMagnitude(double value) {
            int exp = (int)Math.Floor(Math.Log10(value));
            return Math.Pow(10, exp);
        }

        private static double AdjustToPrecision(double input, double precision, Func<double, double> adjuster) {
            
            // Only the power of ten of precision counts, so 0.5 acts as 0.1: 0.75 / 0.1 = 7.5,
            // ceiling 8, result 0.8.
            double magnitude = OrderOfMagnitude(precision);

            input = (input / magnitude);
            input = adjuster(input);
            input *= magnitude;

            return input;
        }
    }
}
