/*
 * Newtonsoft.Json classes that a Getty Images search response is read into; each JsonProperty
 * attribute binds a property to the snake_case name of its JSON field. SearchResponse holds the
 * Image array, and each Image nests the smaller types declared below it. GettyImagesFilters reads
 * Id, Title, Caption, Orientation, ProductTypes, DateCreated, DisplaySizes and DownloadSizes from
 * each Image.
 */
using System;
using Newtonsoft.Json;

namespace LorviLin.ContentRepository.Tombstone.Connectors.GettyImages
{
    public class SearchResponse
    {
        /// <summary>
        /// Declared as long, so counts beyond the int range still deserialize.
        /// </summary>
        [JsonProperty("result_count")]
        public long ResultCount { get; set; }

        /// <summary>
        /// Newtonsoft leaves a property at its default when its field is absent from the JSON, so
        /// arrays such as this one can be null.
        /// </summary>
        [JsonProperty("images")]
        public Image[] Images { get; set; }

        [JsonProperty("related_searches")]
        public RelatedSearch[] RelatedSearches { get; set; }
    }

    public class Image
    {
        [JsonProperty("allowed_use")]
        public AllowedUse AllowedUse { get; set; }

        [JsonProperty("alternative_ids")]
        public AlternativeIds AlternativeIds { get; set; }

        [JsonProperty("artist")]
        public string Artist { get; set; }

        [JsonProperty("asset_family")]
        public string AssetFamily { get; set; }

        [JsonProperty("call_for_image")]
        public bool CallForImage { get; set; }

        [JsonProperty("caption")]
        public string Caption { get; set; }

        [JsonProperty("collection_code")]
        public string CollectionCode { get; set; }

        [JsonProperty("collection_id")]
        public long CollectionId { get; set; }

        [JsonProperty("collection_name")]
        public string CollectionName { get; set; }

        [JsonProperty("color_type")]
        public string ColorType { get; set; }

        [JsonProperty("copyright")]
        public string Copyright { get; set; }

        [JsonProperty("date_camera_shot")]
        public DateTimeOffset DateCameraShot { get; set; }

        /// <summary>
        /// The offset given in the JSON is kept here; GettyImagesFilters reads
        /// DateCreated.DateTime, which keeps only the clock time.
        /// </summary>
        [JsonProperty("date_created")]
        public DateTimeOffset DateCreated { get; set; }

        /// <summary>
        /// GettyImagesFilters uses the Uri of the first entry as the popup preview, or null when
        /// the array is empty.
        /// </summary>
        [JsonProperty("display_sizes")]
        public DisplaySize[] DisplaySizes { get; set; }

        /// <summary>
        /// This shares its JSON name with the download_product query parameter that GetQueryParams
        /// always sends.
        /// </summary>
        [JsonProperty("download_product")]
        public string DownloadProduct { get; set; }

        [JsonProperty("editorial_segments")]
        public string[] EditorialSegments { get; set; }

        [JsonProperty("event_ids")]
        public long[] EventIds { get; set; }

        [JsonProperty("graphical_style")]
        public string GraphicalStyle { get; set; }

        /// <summary>
        /// This becomes the identifier of the SearchResult built from the image.
        /// </summary>
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("keywords")]
        public Keyword[] Keywords { get; set; }

        [JsonProperty("largest_downloads")]
        public LargestDownload[] LargestDownloads { get; set; }

        [JsonProperty("license_model")]
        public string LicenseModel { get; set; }

        [JsonProperty("max_dimensions")]
        public MaxDimensions MaxDimensions { get; set; }

        /// <summary>
        /// This is placed in the metadata as received and is not mapped onto the display values
        /// offered by the Orientation filter.
        /// </summary>
        [JsonProperty("orientation")]
        public string Orientation { get; set; }

        [JsonProperty("people")]
        public string[] People { get; set; }

        /// <summary>
        /// Each entry is looked up in SubscriptionFriendlyNames, so "editorialsubscription" is
        /// shown as "Editorial".
        /// </summary>
        [JsonProperty("product_types")]
        public string[] ProductTypes { get; set; }

        [JsonProperty("quality_rank")]
        public long QualityRank { get; set; }

        [JsonProperty("referral_destinations")]
        public ReferralDestination[] ReferralDestinations { get; set; }

        [JsonProperty("title")]
        public string Title { get; set; }

        [JsonProperty("uri_oembed")]
        public string UriOembed { get; set; }

        [JsonProperty("istock_licenses")]
        public IstockLicense[] IstockLicenses { get; set; }

        /// <summary>
        /// GetQueryParams requests this field through its fields parameter. Each Name is turned
        /// into a display size, for example "x_small" into "0. XS", and a null array makes the
        /// metadata show "N/A".
        /// </summary>
        [JsonProperty("download_sizes")]
        public DownloadSize[] DownloadSizes { get; set; }
    }

    public class AllowedUse
    {
        [JsonProperty("how_can_i_use_it")]
        public string HowCanIUseIt { get; set; }

        [JsonProperty("release_info")]
        public string ReleaseInfo { get; set; }

        [JsonProperty("usage_restrictions")]
        public string[] UsageRestrictions { get; set; }
    }

    /// <summary>
    /// The property names keep the JSON names additionalProp1 to additionalProp3 as they stand.
    /// </summary>
    public class AlternativeIds
    {
        [JsonProperty("additionalProp1")]
        public string AdditionalProp1 { get; set; }

        [JsonProperty("additionalProp2")]
        public string AdditionalProp2 { get; set; }

        [JsonProperty("additionalProp3")]
        public string AdditionalProp3 { get; set; }
    }

    /// <summary>
    /// Name holds an API size such as "x_large", which must match a value in the Sizes table of
    /// GettyImagesFilters.
    /// </summary>
    public class DownloadSize
    {
        [JsonProperty("name")]
        public string Name { get; set; }
    }

    public class DisplaySize
    {
        [JsonProperty("is_watermarked")]
        public bool IsWatermarked { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("uri")]
        public string Uri { get; set; }
    }

    public class IstockLicense
    {
        [JsonProperty("license_type")]
        public string LicenseType { get; set; }

        [JsonProperty("credits")]
        public long Credits { get; set; }
    }

    public class Keyword
    {
        [JsonProperty("keyword_id")]
        public string KeywordId { get; set; }

        [JsonProperty("text")]
        public string Text { get; set; }

        [JsonProperty("type")]
        public string Type { get; set; }

        [JsonProperty("relevance")]
        public long Relevance { get; set; }

        [JsonProperty("entity_uris")]
        public string[] EntityUris { get; set; }

        [JsonProperty("entity_types")]
        public string[] EntityTypes { get; set; }
    }

    public class LargestDownload
    {
        [JsonProperty("product_id")]
        public string ProductId { get; set; }

        [JsonProperty("product_type")]
        public string ProductType { get; set; }

        [JsonProperty("uri")]
        public string Uri { get; set; }

        [JsonProperty("agreement_name")]
        public string AgreementName { get; set; }
    }

    public class MaxDimensions
    {
        [JsonProperty("height")]
        public long Height { get; set; }

        [JsonProperty("width")]
        public long Width { get; set; }
    }

    public class ReferralDestination
    {
        [JsonProperty("site_name")]
        public string SiteName { get; set; }

        [JsonProperty("uri")]
        public string Uri { get; set; }
    }

    public class RelatedSearch
    {
        [JsonProperty("phrase")]
        public string Phrase { get; set; }

        [JsonProperty("url")]
        public string Url { get; set; }
    }
}
