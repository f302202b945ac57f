/*
 * Turns a field type and its raw list of possible values into the matching mergeable value set or
 * range. Types that carry no possible values give null, Id is refused, and an undefined enum value
 * throws.
 */
using System;
using System.ComponentModel;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Services;
using System.Linq;

namespace LorviLin.ContentRepository.Tombstone.PossibleValues
{
    public static class PossibleValuesFactory
    {
        public static IMergeable Build(FieldType fieldType, System.Collections.Generic.IReadOnlyList<object> possibleValues)
        {
            switch (fieldType)
            {
                case FieldType.ConstrainedText:
                case FieldType.ConstrainedTextList:
                    // Every item must be a string or null; otherwise Cast throws when ToList
                    // enumerates the list.
                    return new ConstrainedTextPossibleValues(possibleValues.Cast<string>().ToList());
                case FieldType.Double:
                    // Needs at least two items, with index 0 the minimum and index 1 the maximum.
                    // Any item that is not a boxed double, such as a boxed int or null, becomes 0.
                    return new DoublePossibleValues((possibleValues[0] as double?).GetValueOrDefault(), (possibleValues[1] as double?).GetValueOrDefault());
                case FieldType.Date:
                    // Uses the same two-item layout as the double case, and any item that is not a
                    // boxed DateTime becomes DateTime.MinValue.
                    return new DatePossibleValues((possibleValues[0] as DateTime?).GetValueOrDefault(), (possibleValues[1] as DateTime?).GetValueOrDefault());
                case FieldType.Id:
                    throw new ContentProviderException(
                        string.Format("{0} should not be used as a filter", FieldType.Id));
                case FieldType.Text:
                case FieldType.Boolean:
                case FieldType.Unsupported:
                case FieldType.ImagePath:
                    return null;
                default:
                    throw new InvalidEnumArgumentException(nameof(fieldType), (int)fieldType, typeof(FieldType));
            }
        }
    }
}
