namespace LorviLin.Scripting.Wrappers
{
    /// <summary>
    /// A wrapper whose members are read with keys of one wrapper type, such as an array's numeric
    /// indexes. A key of any other type reaches GetMember as null.
    /// </summary>
    public abstract class ValueWrapperGeneric<TMember, TKey> : ValueWrapper
        where TMember : ValueWrapper
        where TKey : ValueWrapper
    {
        public abstract TMember GetMember(TKey? key);

        public override ValueWrapper GetMember(ValueWrapper? member)
        {
            return GetMember(member as TKey);
        }
    }
}
