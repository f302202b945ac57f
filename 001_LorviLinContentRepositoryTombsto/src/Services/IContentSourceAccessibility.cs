using System.Threading.Tasks;
using LorviLin.Common.Enums;

namespace LorviLin.ContentRepository.Tombstone.Services
{
    public interface IContentSourceAccessibility
    {
        Task<AccessibilityType> GetAccessibilityTypeAsync();
    }
}
