using System;

namespace LibExpeDataUI
{
    /// <summary>
    /// Exception related to issuing commands on the graph.
    /// </summary>
    public class GraphCommandException : Exception
    {
        /// <summary>
        /// Carries only a message; there is no inner-exception constructor.
        /// </summary>
        public GraphCommandException(String message) : base(message)
        {

        }
    }
}
