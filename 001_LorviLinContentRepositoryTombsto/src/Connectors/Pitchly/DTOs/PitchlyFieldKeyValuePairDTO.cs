/*
 * Pairs a field id with its value and reports whether the value refers to another record, judged
 * by a marker inside the string value.
 */
namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs
{
    using System;

    using Common.Attributes;

    [Serializable, SerializedIn(ContentRepoConstants.PitchlyWebProvider)]
    public class PitchlyFieldKeyValuePairDTO
    {
        private const string PipeAndPitchlyRecordIdPrefix = "|rec";

        public string FieldId { get; set; }

        public PitchlyValue Value { get; set; }

        public bool IsReferenceFieldValue()
        {
            string innerValueAsString = GetInnerValueAsString();

            if (innerValueAsString == null)
            {
                return false;
            }

            // Null and non-string values are never references; a string counts as one when the
            // marker appears anywhere in it.
            return innerValueAsString.Contains(PipeAndPitchlyRecordIdPrefix);
        }

        public string GetInnerValueAsString()
        {
            // This returns null when Value is null or when Val is not a string, for example a
            // number.
            return this.Value?.Val as string;
        }
    }
}
