/*
 * Resources section of a pipeline run response, holding only the repositories entry.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzurePipelineRunResourceDTO
    {
        public AzureRepositoriesDTO Repositories { get; set; }
    }
}
