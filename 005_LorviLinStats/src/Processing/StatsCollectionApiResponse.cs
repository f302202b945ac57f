/*
 * JSON reply from the stats endpoint: an optional message, plus the file names the server
 * accepted, each still encrypted.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Attributes;

namespace LorviLin.Stats.Processing
{
    [Serializable]
    [SerializedIn("Exchanges with LorviLin endpoints", Method.JSON, "")]
    public class StatsCollectionApiResponse
    {
        public string Message;
        /// <summary>
        /// Each entry is decrypted by StatsSender before being handed to the deleter.
        /// </summary>
        public IList<string> ProcessedFiles;
    }
}
