/*
 * Wraps a native body-mass analysis routine. The public AnalyzeBodyMass passes the managed array
 * and its length to the cdecl export, copies a float buffer of the same length out of the returned
 * pointer, and then hands that pointer back to the native Collect export.
 */
using System;
using System.Runtime.InteropServices;

namespace LibDataAnalysis
{

    public static class DataAnalysisCpp
    {

        [DllImport(@"clib\DataAnalysis.dll", EntryPoint = "AnalyzeBodyMass",
            CallingConvention = CallingConvention.Cdecl,
            CharSet = CharSet.Auto, SetLastError = true)]
        static extern IntPtr AnalyzeBodyMass(
            float[] data, int count, float z, int sdSlide, float minSD, float maxSD,
            float minHabitatMass, float maxHabitatMass, float minMassAllowed, float maxMassAllowed, bool extrapolate);

        [DllImport(@"clib\DataAnalysis.dll", EntryPoint = "Collect",
            CallingConvention = CallingConvention.Cdecl,
            CharSet = CharSet.Auto, SetLastError = true)]
        static extern void Collect(IntPtr ptr);

        static float[] MarshalResult(IntPtr resultPtr, int length)
        {
            var dataArray = new float[length];
            Marshal.Copy(resultPtr, dataArray, 0, length);
            // Collect runs only after Marshal.Copy has finished, so the managed array is filled
            // before the pointer is handed back.
            Collect(resultPtr);
            return dataArray;
        }

        public static float[] AnalyzeBodyMass(float[] data, float z, int sdSlide, float minSD, float maxSD,
            float minHabitatMass, float maxHabitatMass, float minMassAllowed, float maxMassAllowed, bool extrapolate)
        {
            var result = AnalyzeBodyMass(data, data.Length, z, sdSlide, minSD, maxSD,
                minHabitatMass, maxHabitatMass, minMassAllowed, maxMassAllowed, extrapolate);

            // The native result is read as exactly data.Length floats, so the output always has
            // the same length as the input.
            return MarshalResult(result, data.Length);

        }
    }
}
