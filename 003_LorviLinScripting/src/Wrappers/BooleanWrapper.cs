/*
 * Boolean script value, supporting logical not plus && and || between two booleans.
 */
using Esprima.Ast;

namespace LorviLin.Scripting.Wrappers
{
	public class BooleanWrapper : ValueWrapper
	{
		public bool Value { get; }

		public BooleanWrapper(bool value)
		{
			Value = value;
		}

		public override ValueWrapper ApplyUnaryOperator(UnaryOperator op)
		{
			return op switch
			{
				UnaryOperator.LogicalNot => new BooleanWrapper(!Value),
				_ => base.ApplyUnaryOperator(op)
			};
		}

		/// <summary>
		/// Gives the plain bool, which can serve as a dictionary key or for comparisons.
		/// </summary>
		public override object? ToPrimitive()
		{
			return Value;
		}

		public override ValueWrapper ApplyBinaryOperator(BinaryOperator op, ValueWrapper outerValue)
		{
			// Both operands are already evaluated. A non-boolean right operand fails the cast, and
			// other operators are left to the base class.
			return op switch
			{
				BinaryOperator.LogicalAnd => new BooleanWrapper(Value && outerValue.Cast<BooleanWrapper>().Value),
				BinaryOperator.LogicalOr => new BooleanWrapper(Value || outerValue.Cast<BooleanWrapper>().Value),

				_ => base.ApplyBinaryOperator(op, outerValue)
			};
		}
	}
}
