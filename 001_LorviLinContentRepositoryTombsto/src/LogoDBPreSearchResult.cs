/*
 * Immutable holder of a domain URL, a brand name and a thumbnail string, all set once in the
 * constructor.
 */
namespace LorviLin.ContentRepository.Tombstone
{
	public class LogoDBPreSearchResult
	{
		public string DomainUrl { get; }
		public string BrandName { get; }
		public string Thumbnail { get; }

		public LogoDBPreSearchResult(string domainUrl, string brandName, string thumbnail)
		{
			DomainUrl = domainUrl;
			BrandName = brandName;
			Thumbnail = thumbnail;
		}
	}
}
