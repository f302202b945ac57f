using System;
using System.Reflection;
using Esprima.Ast;

namespace LorviLin.Scripting.Wrappers
{
    /// <summary>
    /// The base of every value a script handles. Members marked <see cref="ScriptVisible"/> are
    /// read, written and called by their script name; any other member goes to GetMember and
    /// SetMember, which the wrappers override.
    /// </summary>
    public abstract class ValueWrapper
    {
        /// <summary>
        /// Throws InvalidCastException when this value is not a T.
        /// </summary>
        public T Cast<T>() where T : ValueWrapper
        {
            return (T) this;
        }

        /// <summary>
        /// Throws the exception built by <paramref name="exceptionFactory"/> when this value is not a T.
        /// </summary>
        public T Cast<T>(Func<Exception> exceptionFactory) where T : ValueWrapper
        {
            return this as T ?? throw exceptionFactory();
        }

        /// <summary>
        /// Strict equality and inequality compare the primitive values; every other operator is
        /// left to the wrappers.
        /// </summary>
        public virtual ValueWrapper ApplyBinaryOperator(BinaryOperator op, ValueWrapper outerValue)
        {
            return op switch
            {
                BinaryOperator.StrictlyEqual => new BooleanWrapper(Equals(ToPrimitive(), outerValue.ToPrimitive())),
                BinaryOperator.StrictlyNotEqual => new BooleanWrapper(!Equals(ToPrimitive(), outerValue.ToPrimitive())),
                _ => throw new NotSupportedException($"Operator {op} is not supported on {GetType().GetScriptVisibleName()}")
            };
        }

        public virtual ValueWrapper ApplyUnaryOperator(UnaryOperator op)
        {
            throw new NotSupportedException($"Operator {op} is not supported on {GetType().GetScriptVisibleName()}");
        }

        /// <summary>
        /// The .NET value this wrapper stands for; a value with no primitive form is itself.
        /// </summary>
        public virtual object? ToPrimitive()
        {
            return this;
        }

        public virtual ValueWrapper GetMember(ValueWrapper? member)
        {
            throw new NotSupportedException($"{GetType().GetScriptVisibleName()} has no member {member}");
        }

        public virtual void SetMember(string memberName, ValueWrapper value)
        {
            throw new NotSupportedException($"{GetType().GetScriptVisibleName()} has no member {memberName}");
        }

        /// <summary>
        /// A name matching a script-visible property gives its value, one matching a script-visible
        /// method gives that method as a function; anything else goes to GetMember.
        /// </summary>
        internal ValueWrapper GetMember_Internal(ValueWrapper member)
        {
            if (member is StringWrapper { Value: not null } name)
            {
                PropertyInfo? property = ScriptVisible.GetProperty(GetType(), name.Value);
                if (property is not null)
                {
                    return (ValueWrapper) property.GetValue(this);
                }

                MethodInfo? method = ScriptVisible.GetMethod(GetType(), name.Value);
                if (method is not null)
                {
                    return new DotNetFunctionWrapper(this, method);
                }
            }

            return GetMember(member);
        }

        /// <summary>
        /// A name matching a script-visible property sets it; anything else goes to SetMember.
        /// </summary>
        internal void SetMember_Internal(string memberName, ValueWrapper value)
        {
            PropertyInfo? property = ScriptVisible.GetProperty(GetType(), memberName);
            if (property is not null)
            {
                property.SetValue(this, value);
                return;
            }

            SetMember(memberName, value);
        }
    }
}
