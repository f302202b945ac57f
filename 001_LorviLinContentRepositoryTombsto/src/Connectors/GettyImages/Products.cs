/*
 * Deserialization targets for a products listing; Products and Id carry no JsonProperty, so
 * Newtonsoft matches them to the JSON by name, ignoring case.
 */
using Newtonsoft.Json;

namespace LorviLin.ContentRepository.Tombstone.Connectors.GettyImages
{
    public class ProductsResponse
    {
        public Product[] Products { get; set; }
    }

    public class Product
    {
        public string Id { get; set; }

        [JsonProperty("type")]
        public string ProductType { get; set; }
    }
}
