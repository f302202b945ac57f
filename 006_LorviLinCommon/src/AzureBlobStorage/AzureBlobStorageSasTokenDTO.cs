/*
 * Shape of the JSON token file that the factory reads from the install folder and version-checks
 * before use.
 */
using System;
using LorviLin.Common.Attributes;
using LorviLin.Common.Serialization;

namespace LorviLin.Common.AzureBlobStorage
{
    [Serializable]
    [SerializedIn("Dedicated file in install folder", Method.JSON)]
    public class AzureBlobStorageSasTokenDTO : ConfigurationVersionDTO
    {
        public string SasToken { get; set; }
    }
}
