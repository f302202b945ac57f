/*
 * Build outcomes read from Azure DevOps REST JSON responses; SerializedIn's constructors discard
 * their arguments, so it acts only as a marker.
 */
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [SerializedIn("Azure REST API responses", Method.JSON)]
    [System.Serializable]
    public enum AzurePipelineResult
    {
        // https://docs.microsoft.com/fr-fr/rest/api/azure/devops/build/builds/get%20build?view=azure-devops-rest-6.1#buildresult
        Canceled,
        Failed,
        Succeeded,
        Unknown,
    }
}
