/*
 * Holds a script number as a double and evaluates plus, minus, times, divide and less-than against
 * another wrapped value, returning new wrappers; other operators fall to the base class.
 */
using System;
using System.Linq;
using Esprima.Ast;
using System.Globalization;

namespace LorviLin.Scripting.Wrappers
{
	public class NumberWrapper : ValueWrapper
	{
		public readonly double Value;

		public NumberWrapper(double value)
		{
			Value = value;
		}

		public float ToSingle()
		{
			return Convert.ToSingle(Value);
		}

		public override ValueWrapper ApplyBinaryOperator(BinaryOperator op, ValueWrapper outerValue)
		{
			// The right operand is cast before the switch, so this runs even for operators handed
			// to the base class.
			double outElementVal = outerValue.Cast<NumberWrapper>().Value;
			switch (op)
			{
				case BinaryOperator.Plus:
					return new NumberWrapper(Value + outElementVal);
				case BinaryOperator.Minus:
					return new NumberWrapper(Value - outElementVal);
				case BinaryOperator.Times:
					return new NumberWrapper(Value * outElementVal);
				case BinaryOperator.Divide:
					// Double division: 1/0 gives Infinity, 0/0 gives NaN.
					return new NumberWrapper(Value / outElementVal);
				case BinaryOperator.Less:
					return new BooleanWrapper(Value < outElementVal);
				default:
					return base.ApplyBinaryOperator(op, outerValue);

			}
		}

		public override string ToString()
		{
			// Invariant culture keeps 1.5 as "1.5" whatever the locale.
			return Value.ToString(CultureInfo.InvariantCulture);
		}

		public override object ToPrimitive()
		{
			return Value;
		}
	}
}
