/*
 * Run list from an Azure REST API response: the count plus each run in Value.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzurePipelineRunsDTO
    {
        public int Count { get; set; }
        public List<AzurePipelineRunDTO> Value { get; set; }
    }
}
