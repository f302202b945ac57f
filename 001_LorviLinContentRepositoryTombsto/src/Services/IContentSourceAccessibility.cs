using System.Threading.Tasks;
using LorviLin.ContentRepository.Tombstone.Connectors;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    public interface IContentSourceAccessibility
    {
        Task<AccessibilityType> GetAccessibilityTypeAsync();
    }
}
