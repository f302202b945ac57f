namespace LorviLin.ContentRepository.Tombstone
{
    public static class ContentRepoConstants
    {
        /// <summary>
        /// Where the Pitchly DTOs are serialized, as their SerializedIn attributes name it.
        /// </summary>
        public const string PitchlyWebProvider = "PitchlyWebProvider";
    }
}
