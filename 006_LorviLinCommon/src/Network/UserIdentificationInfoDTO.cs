using System;
using LorviLin.Common.Attributes;

namespace LorviLin.Common.Network
{
    /// <summary>
    /// Who sends a request to the vendor's portal: WithServerAuthorizationEncryption carries it.
    /// </summary>
    [Serializable]
    [SerializedIn("Authorization header of the requests to the vendor's portal", Method.JSON)]
    public class UserIdentificationInfoDTO
    {
        public string CodeClient { get; set; }
        public string Mail { get; set; }
        public string MachineCode { get; set; }
    }
}
