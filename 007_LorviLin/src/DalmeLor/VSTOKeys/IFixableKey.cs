using System;

namespace DalmeLor.VSTOKeys
{
    /// <summary>
    /// The (object, EventArgs) overload matches EventHandler, so it can be attached directly to an
    /// event; the parameterless overload reports whether anything changed.
    /// </summary>
    public interface IFixableKey
    {
        string FullPath { get; }

        /// <summary>
        /// Fixes the operating extension's registry key for the provided file path
        /// if it is incorrect.
        /// </summary>
        /// <param name="sender">Event</param>
        /// <param name="e">Error</param>
        void FixKeyIfNeeded(object sender, EventArgs e);

        /// <summary>
        /// Fixes the operating extension's registry key for the provided file path 
        /// if it is incorrect.
        /// </summary>
        /// <returns>
        /// Returns <see langword="true" /> when a change was made.
        /// </returns>
        bool FixKeyIfNeeded();
    }
}
