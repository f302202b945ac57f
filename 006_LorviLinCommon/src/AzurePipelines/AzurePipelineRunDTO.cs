/*
 * One pipeline run as returned by the Azure REST API, with its repositories, state, result and
 * finish time.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.AzurePipelines
{
    [Serializable]
    [SerializedIn("Azure REST API responses", Method.JSON)]
    public class AzurePipelineRunDTO
    {
        public string ID { get; set; }

        public string Url { get; set; }

        public AzurePipelineRunResourceDTO Resources { get; set; }

        /// <summary>
        /// FinishedDate is parsed again on every read. With RoundtripKind, a trailing "Z" gives a
        /// UTC value and an explicit offset gives local time. A null FinishedDate throws.
        /// </summary>
        public DateTime Date => DateTime.Parse(FinishedDate, null, System.Globalization.DateTimeStyles.RoundtripKind);

        public string FinishedDate { get; set; }

        public AzurePipelineState State { get; set; }

        public AzurePipelineResult Result { get; set; }
    }
}
