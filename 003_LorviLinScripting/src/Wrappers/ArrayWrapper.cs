/*
 * Array value exposed to scripts under the name Array. It stores its elements in a list and offers
 * length, push, includes and join, plus integer indexing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Esprima.Ast;

namespace LorviLin.Scripting.Wrappers
{
    [ScriptVisible("Array")]
    public class ArrayWrapper : ValueWrapperGeneric<ValueWrapper, NumberWrapper>
    {
        private const string DefaultSeparator = ",";

        public List<ValueWrapper> Elements { get; }

        [ScriptVisible("length")]
        public NumberWrapper Length => new NumberWrapper(Elements.Count);

        public ArrayWrapper(IEnumerable<ValueWrapper> elements)
        {
            Elements = elements.ToList();
        }

        [ScriptVisible("push")]
        public NumberWrapper Push(ValueWrapper item)
        {
            Elements.Add(item);
            // Like the script push, this returns the new length: pushing onto a two-element array
            // returns 3.
            return new NumberWrapper(Elements.Count);
        }

        [ScriptVisible("includes")]
        public BooleanWrapper Includes(ValueWrapper value)
        {
            // Each element is compared with the script's strict equality operator, and the result
            // must come back as a BooleanWrapper.
            return new BooleanWrapper(Elements.Any(e => ((BooleanWrapper) e.ApplyBinaryOperator(BinaryOperator.StrictlyEqual, value)).Value));
        }

        [ScriptVisible("join")]
        public StringWrapper Join(StringWrapper? separator = null)
        {
            // Without a separator argument the parts are joined with a comma, so ["a","b"] becomes
            // "a,b".
            string separatorValue = separator?.Value ?? DefaultSeparator;
            return new StringWrapper(string.Join(separatorValue, GetStringParts()));
        }

        public override ValueWrapper GetMember(NumberWrapper? indexProperty)
        {
            NumberWrapper idx = indexProperty ?? throw new NotSupportedException(
                "Arrays can only be indexed with integers, " +
                $"got {indexProperty.GetType().GetScriptVisibleName()} instead");

            // Only whole numbers are accepted: 2.0 % 1 is 0 and indexes element 2, while 1.5 % 1
            // is 0.5 and throws. An index outside the list makes the List indexer throw.
            if (idx.Value % 1 != 0)
            {
                throw new NotSupportedException("Arrays cannot be indexed with decimals");
            }

            return Elements[(int) idx.Value];
        }

        private string[] GetStringParts()
        {
            try
            {
                // Every element must be a StringWrapper. The first element of any other type
                // aborts the whole join.
                return Elements.Select(e => e.Cast<StringWrapper>().Value).ToArray();
            }
            catch (InvalidCastException)
            {
                // The message uses the script-visible names, so it reads "Array.join", not the
                // .NET method name.
                var arrayType = typeof(ArrayWrapper).GetScriptVisibleName();
                var joinMethod = typeof(ArrayWrapper).GetMethod("Join")!.GetScriptVisibleName();
                throw new InvalidOperationException($"{arrayType}.{joinMethod} can only be used with string arrays");
            }
        }
    }
}
