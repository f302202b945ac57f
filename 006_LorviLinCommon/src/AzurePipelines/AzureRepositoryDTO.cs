/*
 * Repository entry of a pipeline run, with its ref name and version strings.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzureRepositoryDTO
    {
        public string RefName { get; set; }
        public string Version { get; set; }
    }
}
