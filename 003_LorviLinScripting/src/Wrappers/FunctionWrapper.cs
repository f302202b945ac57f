using System.Reflection;

namespace LorviLin.Scripting.Wrappers
{
	/// <summary>
	/// Abstract class targeting either a .NET <see cref="MethodInfo"/> or a JS function defined within the script text we run.
	/// </summary>
	public abstract class FunctionWrapper : ValueWrapper
	{
		/// <summary>
		/// The name of the function.
		/// </summary>
		public abstract string? Name { get; }

		/// <summary>
		/// Invokes the function.
		/// </summary>
		/// <param name="arguments">An array of values that are the parameters to be passed to the function.</param>
		public abstract ValueWrapper? Invoke(ValueWrapper[] arguments);
	}
}
