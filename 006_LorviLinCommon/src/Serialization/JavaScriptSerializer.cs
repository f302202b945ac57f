using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace LorviLin.Common.Serialization
{
    public static class JavaScriptSerializer
    {
        /// <summary>
        /// JSON as JavaScript code expects it: property names in camel case.
        /// </summary>
        public static string SerializeToJavaScriptJson(this object value)
        {
            return JsonConvert.SerializeObject(value, new JsonSerializerSettings { ContractResolver = new CamelCasePropertyNamesContractResolver() });
        }
    }
}
