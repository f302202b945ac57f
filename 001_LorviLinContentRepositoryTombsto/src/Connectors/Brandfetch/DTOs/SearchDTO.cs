/*
 * JSON shape of one search endpoint hit: brand name, domain and icon, as public fields.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Brandfetch.DTOs
{
    [Serializable]
    [SerializedIn("BrandfetchProxy", Method.JSON, "")]
    public class SearchDTO
    {
        public string name;
        public string domain;
        public string icon;
    }
}
