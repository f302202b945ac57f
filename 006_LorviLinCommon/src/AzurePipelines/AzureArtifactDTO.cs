/*
 * Artifact entry from an Azure REST API response, exposing only its resource with the download
 * URL.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzureArtifactDTO
    {
        public AzureResourceDTO Resource { get; set; }
    }
}
