/*
 * JSON shape of the brands endpoint response, holding the list of logos for one domain.
 */
using System;
using Newtonsoft.Json;
using System.Collections.Generic;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs
{
    [Serializable]
    [SerializedIn("BrandfetchProxy", Method.JSON, "")]
    public class LogosDTO
    {
        public List<LogoDTO> logos { get; set; }
    }
}
