/*
 * Repositories section of a pipeline run, exposing only the "self" repository.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzureRepositoriesDTO
    {
        public AzureRepositoryDTO Self { get; set; }
    }
}
