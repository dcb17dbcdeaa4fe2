/*
 * Exception that only carries a message; the library throws it for load failures and out-of-range
 * values.
 */
using System;

namespace LibExpeData
{
    /// <summary>
    /// LibExpedata-specific exception
    /// </summary>
    public class ExpeDataException : Exception
    {
        public ExpeDataException(string message) : base(message) { }
    }
}
