/*
 * Translates between Getty Images search data and the connector's filtering model, in both
 * directions. GetFields and GetPossibleValuesAsync describe which filters a user can set and which
 * values they allow. GetQueryParams turns the active filters into query parameters for a search
 * request. GetMetadataFromResult turns each returned Image into a SearchResult keyed by the same
 * field names. The static Sizes and SubscriptionFriendlyNames tables serve both directions, so the
 * display names shown to the user are mapped back to API names when a filter is sent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using LorviLin.ContentRepository.FilteringModel;

namespace LorviLin.ContentRepository.Tombstone.Connectors.GettyImages
{
    internal class GettyImagesFilters
    {
        private const string ServiceName = "GettyImages";

        /// <summary>
        /// These are offered verbatim as the Composition values; AddOptionListFilter later rewrites
        /// each one into query form, so "Close up" is sent as "close_up".
        /// </summary>
        private static readonly string[] Compositions = { "Abstract", "Candid", "Close up", "Copy space",
            "Cut out", "Full frame", "Full length", "Headshot", "Looking at camera",
            "Macro", "Portrait", "Sparse", "Still life", "Three quarter length", "Waist up" };

        // key = name of the size for the user, value = the corresponding name in API
        private static readonly List<KeyValuePair<string, string>> Sizes = new List<KeyValuePair<string, string>>
        {
            new KeyValuePair<string, string>("0. XS", "x_small"),
            new KeyValuePair<string, string>("1. S", "small"),
            new KeyValuePair<string, string>("2. M", "medium"),
            new KeyValuePair<string, string>("3. L", "large"),
            new KeyValuePair<string, string>("4. XL", "x_large"),
            new KeyValuePair<string, string>("5. XXL", "xx_large"),
            new KeyValuePair<string, string>("6. Vector", "vector")
        };

        // key = value from the API, value = the friendly name
        public static readonly Dictionary<string, string> SubscriptionFriendlyNames = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "editorialsubscription", "Editorial" },
            { "premiumaccess", "Premium Access" },
            { "easyaccess", "Easy Access" }
        };

        /// <summary>
        /// This is sent as download_product when no Subscription filter is active, and it matches a
        /// key of SubscriptionFriendlyNames.
        /// </summary>
        private const string EditorialSubsciption = "editorialsubscription";

        #region filters names

        private const string TitleField = "Title";
        private const string CaptionField = "Caption";
        private const string SubscriptionField = "Subscription";
        private const string SizeField = "Size";
        private const string OrientationField = "Orientation";
        private const string CompositionField = "Composition";

        #endregion

        /// <summary>
        /// Size is the only list-typed field; the others take a single text value. Caption differs
        /// from the rest only in the last boolean argument.
        /// </summary>
        public static List<Field> GetFields()
        {
            return new List<Field>
            {
                new Field(TitleField, TitleField, FieldType.Text, true, false, true, ServiceName),
                new Field(SubscriptionField, SubscriptionField, FieldType.ConstrainedText, true, false, true, ServiceName),
                new Field(SizeField, SizeField, FieldType.ConstrainedTextList, true, false, true, ServiceName),
                new Field(CaptionField, CaptionField, FieldType.Text, true, false, false, ServiceName),
                new Field(OrientationField, OrientationField, FieldType.ConstrainedText, true, false, true, ServiceName),
                new Field(CompositionField, CompositionField, FieldType.ConstrainedText, true, false, true, ServiceName)
            };
        }

        public static SearchResult<byte[]> GetMetadataFromResult(Image image)
        {
            // Every product type on the image must be a key of SubscriptionFriendlyNames (case
            // ignored) or the indexer throws; for example ["easyaccess","premiumaccess"] gives
            // "Easy Access, Premium Access". Size falls back to a one-item "N/A" array when there
            // are no download sizes, Composition is always "N/A", and PopupPreviewUri is null when
            // DisplaySizes is empty.
            var metadata = new Dictionary<string, object>
            {
                { "PopupPreviewUri", image.DisplaySizes.FirstOrDefault()?.Uri },
                { TitleField, image.Title },
                { SubscriptionField, string.Join(", ", image.ProductTypes.Select(pt => SubscriptionFriendlyNames[pt])) },
                { SizeField, image.DownloadSizes?.Select(GetDisplayNameForSize).ToArray() ?? new []{"N/A" } },
                { CaptionField, image.Caption },
                { CompositionField, "N/A" },
                { OrientationField, image.Orientation }
            };

            // DateTime drops the offset from DateCreated and keeps only its clock time.
            return new SearchResult<byte[]>(image.Id, image.DateCreated.DateTime, metadata: metadata);
        }

        /// <summary>
        /// Subscription values come from the caller's delegate, so that is the only case that
        /// awaits; Title, Caption and any other name throw NotImplementedException.
        /// </summary>
        public static async Task<IReadOnlyList<object>> GetPossibleValuesAsync(IField field, Func<Task<List<object>>> getSubscriptionsAsync)
        {
            switch (field.Name)
            {
                case SubscriptionField:
                    return await getSubscriptionsAsync();
                case SizeField:
                    return GetPossibleSizes();
                case OrientationField:
                    return GetOrientationFilter();
                case CompositionField:
                    return GetCompositionFilter();
                default:
                    throw new NotImplementedException();
            }
        }

        public static Dictionary<string, string> GetQueryParams(List<IFilter> activeFilters)
        {
            // fields and download_product are sent on every request, even with no active filters;
            // the other parameters are added only when their filter is active.
            var queryParameters = new Dictionary<string, string>
            {
                { "fields", "orientation,summary_set,download_product,download_sizes" },
                { "download_product", GetDownloadProduct(activeFilters) }
            };

            AddSizeFilter(activeFilters, queryParameters);
            AddOptionListFilter(activeFilters, OrientationField, "orientations", queryParameters);
            AddOptionListFilter(activeFilters, CompositionField, "compositions", queryParameters);

            return queryParameters;
        }

        private static List<object> GetPossibleSizes()
        {
            return Sizes.Select(kvp => kvp.Key).Cast<object>().ToList();
        }

        private static List<object> GetOrientationFilter()
        {
            return new List<object>
            {
                "Horizontal",
                "Vertical",
                "Square",
                "Panoramic horizontal",
                "Panoramic vertical"
            };
        }

        private static List<object> GetCompositionFilter()
        {
            return Compositions.Cast<object>().ToList();
        }

        private static void AddOptionListFilter(
            List<IFilter> activeFilters, string filterName, string queryName, Dictionary<string, string> queryParameters)
        {
            var filter = activeFilters.GetByNameOrNull(filterName);

            if (filter == null)
            {
                return;
            }

            // Each value is lower-cased, its spaces become underscores, and the results are joined
            // with commas, so "Panoramic horizontal" and "Square" give
            // "panoramic_horizontal,square".
            var compositions = filter.FilteredValues.AsTextValueList().Select(v => v.Replace(' ', '_').ToLower());
            queryParameters.Add(queryName, string.Join(",", compositions));
        }

        private static void AddSizeFilter(
            IEnumerable<IFilter> activeFilters, Dictionary<string, string> queryParameters)
        {
            // SingleOrDefault throws if more than one Size filter is active.
            var sizeFilter = activeFilters.SingleOrDefault(f => f.Field.Name == SizeField);

            if (sizeFilter == null)
            {
                return;
            }

            // Sizes is scanned in list order, smallest first, so when several sizes are chosen the
            // smallest becomes minimum_size; for example "3. L" and "1. S" give "small". If no
            // chosen value is a key of Sizes, First throws.
            var selectedSize = Sizes.First(s => sizeFilter.FilteredValues.AsTextValueList().Contains(s.Key));
            queryParameters.Add("minimum_size", selectedSize.Value);
        }

        private static string GetDisplayNameForSize(DownloadSize size)
        {
            // Each download size name must appear exactly once among the values of Sizes, or
            // Single throws; for example "medium" maps to "2. M".
            return Sizes.Single(s => s.Value == size.Name).Key;
        }

        private static string GetDownloadProduct(IEnumerable<IFilter> activeFilters)
        {
            var subscriptionFilter = activeFilters.FirstOrDefault(f => f.Field.Name == SubscriptionField);

            if (subscriptionFilter == null)
            {
                return EditorialSubsciption;
            }

            // This maps the chosen friendly name back to its API key, so "Premium Access" becomes
            // "premiumaccess". If several are chosen, whichever entry the dictionary enumerates
            // first wins; if none match, First throws.
            return SubscriptionFriendlyNames.First(s => subscriptionFilter.FilteredValues.AsTextValueList().Contains(s.Value)).Key;
        }
    }
}
