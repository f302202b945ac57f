/*
 * Resource of an Azure pipeline artifact, holding the URL the artifact downloads from.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzureResourceDTO
    {
        public string DownloadUrl { get; set; }
    }
}
