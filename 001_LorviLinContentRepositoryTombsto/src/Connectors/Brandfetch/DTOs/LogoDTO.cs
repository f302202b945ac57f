/*
 * JSON shape of one logo from the brands endpoint: its formats, and tags checked against
 * ForbiddenTags.
 */
using System;
using Newtonsoft.Json;
using System.Collections.Generic;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs
{
    [Serializable]
    [SerializedIn("BrandfetchProxy", Method.JSON, "")]
    public class LogoDTO
    {
        public List<FormatDTO> formats { get; set; }
        public List<string> tags { get; set; }
    }
}
