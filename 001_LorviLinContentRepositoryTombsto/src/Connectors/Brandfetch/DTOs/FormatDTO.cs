/*
 * JSON shape of one file format of a logo: its source location and the format name.
 */
using System;
using Newtonsoft.Json;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs
{
    [Serializable]
    [SerializedIn("BrandfetchProxy", Method.JSON, "")]
    public class FormatDTO
    {
        public string src { get; set; }
        public string format { get; set; }
    }
}
