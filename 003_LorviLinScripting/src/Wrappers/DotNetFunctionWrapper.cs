using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;

namespace LorviLin.Scripting.Wrappers
{
    /// <summary>
    /// Class able to wrap a <see cref="MethodInfo"/> located in the .NET CLR world and make it run when needed in the script environment. 
    /// </summary>
    public class DotNetFunctionWrapper : FunctionWrapper
    {
        private readonly object _thisArg;
        private readonly MethodInfo _method;

        /// <summary>
        /// Initializes a new instance of the <see cref="DotNetFunctionWrapper"/> class.
        /// </summary>
        /// <param name="thisArg">The object on which the method is invoked.</param>
        /// <param name="method">The method information object.</param>
        public DotNetFunctionWrapper(object thisArg, MethodInfo method)
        {
            _thisArg = thisArg;
            _method = method;
        }

        /// <inheritdoc />
        public override string? Name => _method.GetScriptVisibleName();

        /// <inheritdoc/>
        public override ValueWrapper? Invoke(ValueWrapper[] arguments)
        {
            try
            {
                // Arguments are passed as the wrapper objects themselves, so exposed methods must
                // declare ValueWrapper-compatible parameter types.
                object? result = _method.Invoke(_thisArg, GetArgumentValues(arguments));
                // Any returned Task, generic or not, becomes a promise.
                if (result is Task asyncResult)
                {
                    return new PromiseWrapper(asyncResult);
                }

                // Void methods and results that are not wrappers both yield null.
                return result as ValueWrapper;
            }
            catch (TargetInvocationException ex)
            {
                // the script reported an exception raised from within the C# script logic
                throw ex.InnerException ?? ex;
            }
        }

        private object?[] GetArgumentValues(IReadOnlyList<ValueWrapper> arguments)
        {
            ParameterInfo[] parameters = _method.GetParameters().ToArray();
            // Parameters with a default value are optional. For a method (a, b = null), one or two
            // arguments are accepted, and zero or three throw ArgumentException, which carries no
            // script line number.
            int requiredCount = parameters.Count(p => !p.HasDefaultValue);
            if (arguments.Count < requiredCount || arguments.Count > parameters.Length)
            {
                string expected = requiredCount != parameters.Length
                    ? $"between {requiredCount} and {parameters.Length}"
                    : $"{parameters.Length}";
                throw new ArgumentException($"Parameter count mismatch, expected {expected}, got {arguments.Count}");
            }

            return parameters
                .Select((param, position) => GetArgumentOrDefaultParameterValue(param, arguments, position))
                .ToArray();
        }

        private static object? GetArgumentOrDefaultParameterValue(ParameterInfo parameter, IReadOnlyList<ValueWrapper> arguments, int position)
        {
            // Trailing arguments that were not supplied receive the parameter's declared default.
            return position >= arguments.Count ? parameter.DefaultValue : arguments[position];
        }
    }
}
