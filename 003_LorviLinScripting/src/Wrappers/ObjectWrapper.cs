/*
 * Script object value backed by a dictionary of named properties.
 */
using System.Collections.Generic;

namespace LorviLin.Scripting.Wrappers
{
    public class ObjectWrapper : ValueWrapper
    {
        public readonly Dictionary<object, ValueWrapper> Properties;

        public ObjectWrapper() : this(new Dictionary<object, ValueWrapper>())
        {
        }

        public ObjectWrapper(Dictionary<object, ValueWrapper> properties)
        {
            Properties = properties;
        }

        public override void SetMember(string memberName, ValueWrapper value)
        {
            // Assigning an existing name overwrites its value without throwing.
            Properties[memberName] = value;
        }

        public override ValueWrapper GetMember(ValueWrapper? member)
        {
            // The lookup key is the member's primitive value. A key never set makes the Dictionary
            // indexer throw KeyNotFoundException.
            object key = member!.ToPrimitive()!;
            return Properties[key];
        }
    }
}
