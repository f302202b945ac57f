using Esprima.Ast;

namespace LorviLin.Scripting.Wrappers
{
    public class StringWrapper : ValueWrapper
    {
        /// <summary>
        /// Null stands for the script's null literal.
        /// </summary>
        public string? Value { get; }

        public StringWrapper(string? value)
        {
            Value = value;
        }

        /// <summary>
        /// Plus appends the right operand's text, so a number reads with a dot as its decimal separator.
        /// </summary>
        public override ValueWrapper ApplyBinaryOperator(BinaryOperator op, ValueWrapper outerValue)
        {
            return op == BinaryOperator.Plus
                ? new StringWrapper(Value + outerValue)
                : base.ApplyBinaryOperator(op, outerValue);
        }

        public override object? ToPrimitive()
        {
            return Value;
        }

        public override string ToString()
        {
            return Value ?? "null";
        }
    }
}
