using System;
using System.Linq;
using System.Threading.Tasks;
using Esprima.Ast;

namespace LorviLin.Scripting.Wrappers
{
	/// <summary>
	/// A script function that closes over the scope it was declared in.
	/// </summary>
	public class JsFunctionWrapper : FunctionWrapper
	{
		private const string AnonymousFunctionName = "<anonymous>";

		public readonly bool Async;
		public override string? Name { get; }

		private readonly Statement _body;
		private readonly Scope _parentScope;
		private readonly NodeList<Node> _params;

		public JsFunctionWrapper(FunctionDeclaration declaration, Scope parentScope)
		{
			// Unnamed declarations are reported as "<anonymous>".
			Name = declaration.Id?.Name ?? AnonymousFunctionName;
			Async = declaration.Async;
			_body = declaration.Body.Cast<Statement>();
			_parentScope = parentScope;
			_params = declaration.Params;
		}

		public override ValueWrapper? Invoke(ValueWrapper[] arguments)
		{
			return Invoke(arguments, null);
		}

		/// <summary>
		/// Uses the function wrapped by this object and runs it returning the value it returned.
		/// </summary>
		/// <param name="arguments">Arguments to pass to the function.</param>
		/// <param name="decorateScope">A callback to decorate the scope that will be passed to the function.</param>
		/// <example>The script function is <code>function iDecoratedMySelfAlready(hat) { return hat.topScore; }</code>. To call
		/// this function and assign the <code>hat</code> identifier at the same time, you can call this method the following way:
		/// <code>functionWrapper.Invoke(new ValueWrapper[0],
		/// scope => { scope.Add("hat", new StringWrapper("MAXIMUM")); return scope; });</code></example>
		public ValueWrapper? Invoke(ValueWrapper[] arguments, ScopeDecorator? decorateScope)
		{
			// Every call gets a fresh child of the declaring scope, so locals never persist
			// between calls.
			Scope functionScope = InitializeFunctionScope(arguments, decorateScope);
			Task<ValueWrapper?> task = new StatementVisitor(_body, functionScope).VisitAsync();
			// Async functions return a promise at once, possibly while the body is still running.
			if (Async)
			{
				return new PromiseWrapper(task);
			}

			// A non-async body that leaves work pending throws instead of blocking.
			if (!task.IsCompleted)
			{
				throw new InvalidOperationException("An incomplete task has been returned, expected function to run synchronously.");
			}

			return task.GetAwaiter().GetResult();
		}

		private Scope InitializeFunctionScope(ValueWrapper[] arguments, ScopeDecorator? decorateScope)
		{
			Scope functionScope = _parentScope.CreateChild();
			// The decorator's return value is ignored, so it must change the scope it is given. It
			// runs before arguments are bound, and a parameter sharing a decorated name then fails
			// on Add.
			decorateScope?.Invoke(functionScope);
			PopulateScopeWithArguments(functionScope, arguments);
			return functionScope;
		}

		private void PopulateScopeWithArguments(Scope scope, ValueWrapper[] arguments)
		{
			var argumentEnumerator = arguments.GetEnumerator();
			// Parameters without a matching argument stay unbound, so their name resolves through
			// the parent scopes or throws. Duplicate parameter names fail on Add.
			foreach (Node param in _params)
			{
				// Remaining arguments will be ignored
				if (!argumentEnumerator.MoveNext())
				{
					return;
				}

				// Only plain identifier parameters are supported; any other parameter form fails
				// this cast.
				string? name = param.Cast<Identifier>().Name;
				if (name is not null)
				{
					scope.Add(name, (ValueWrapper) argumentEnumerator.Current);
				}
			}
		}

		/// <summary>
		/// A scope wrapper that accepts a function scope and returns an enriched version of this scope.
		/// </summary>
		/// <param name="functionScope">The basic function scope.</param>
		/// <returns>An enriched function scope.</returns>
		public delegate Scope ScopeDecorator(Scope functionScope);
	}
}
