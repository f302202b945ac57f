using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    /// <summary>
    /// Storage type
    /// </summary>
    [Serializable]
    [SerializedIn("Settings and between the client and the server", Method.JSON)]
    public enum PathType
    {
        /// <summary>
        /// Not set: the type is resolved from the path
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Type of the location on disk, SharePoint or Azure Blob
        /// </summary>
        Automatic = 1,

        /// <summary>
        /// UNC path
        /// </summary>
        UNC,

        /// <summary>
        /// SharePoint
        /// </summary>
        SharePoint,

        /// <summary>
        /// SharePoint On Premises
        /// </summary>
        SharePointOnPremises,

        /// <summary>
        /// Azure Blob Storage
        /// </summary>
        AzureBlob,

        /// <summary>
        /// The online documents storage
        /// </summary>
        OnlineDocuments,

        /// <summary>
        /// A URL
        /// </summary>
        Url,

        /// <summary>
        /// A path the user set
        /// </summary>
        Custom,

        /// <summary>
        /// A path relative to its library root
        /// </summary>
        Relative,
    }
}
