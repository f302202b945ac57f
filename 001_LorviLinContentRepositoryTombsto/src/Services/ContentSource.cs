/*
 * Serializable settings value for one content source: friendly name, URL, content type, ribbon
 * quick-access flag and authentication app settings.
 */
using System;
using Newtonsoft.Json;
using LorviLin.Common.Attributes;
using LorviLin.Common.Authentication;
using LorviLin.Common.Extensions;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    [Serializable]
    [SerializedIn("Server side settings", Method.Write, "")]
    public struct ContentSource
    {
        public string FriendlyName { get; set; }
        public string Url { get; set; }
        [JsonIgnore]
        public string ExpandedPath => Url.ToStructuredPath().GetNormalizedExpandedPath();
        public ContentType ContentType { get; set; }
        public bool AddQuickAccessInRibbon { get; set; }
        public ActiveDirectoryAppConfigDto AuthenticationApp { get; set; }
    }
}
