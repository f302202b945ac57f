/*
 * Shared key constant whose value is its own name, through nameof.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors
{
    public class CommonConstants
    {
        public const string PopupPreviewUri = nameof(PopupPreviewUri);
    }
}
