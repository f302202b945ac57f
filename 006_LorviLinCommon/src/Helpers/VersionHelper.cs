using System;

namespace LorviLin.Common.Helpers
{
    public static class VersionHelper
    {
        /// <summary>
        /// The version of the installed suite, which all its assemblies share.
        /// </summary>
        public static Version GetCurrentVersion()
        {
            return typeof(VersionHelper).Assembly.GetName().Version;
        }
    }
}
