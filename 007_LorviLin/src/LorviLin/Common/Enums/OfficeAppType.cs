using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.Enums
{
    /// <summary>
    /// Office application type
    /// </summary>
    [Serializable]
    [SerializedIn("Auto-update lock file to prevent concurrency issues. Do not rename the values", Method.AdHoc)]
    public enum OfficeAppType
    {
        /// <summary>
        /// Excel
        /// </summary>
        Excel,

        /// <summary>
        /// PowerPoint
        /// </summary>
        PowerPoint,

        /// <summary>
        /// Word
        /// </summary>
        Word,

        /// <summary>
        /// Outlook
        /// </summary>
        Outlook
    }
}
