using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    /// <summary>
    /// Mirrors build state values in Azure DevOps REST JSON, so member names should stay aligned
    /// with the response text.
    /// </summary>
    [SerializedIn("Azure REST API responses", Method.JSON)]
    [System.Serializable]
    public enum AzurePipelineState
    {
        /// <summary>
        /// The build is currently in the process of being canceled.
        /// </summary>
        Canceling,
        /// <summary>
        /// The build has completed.
        /// </summary>
        Completed,
        /// <summary>
        /// The build is currently in progress.
        /// </summary>
        InProgress,
        Unknown,
    }
}
