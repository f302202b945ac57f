/*
 * Identifies a field by its friendly name together with its data type.
 */
namespace LorviLin.ContentRepository.FilteringModel
{
	public interface IFieldID
	{
		string FriendlyName { get; }
		FieldType Type { get; }
	}
}
