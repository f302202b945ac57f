using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Esprima;
using Esprima.Ast;
using LorviLin.Common.Helpers;
using LorviLin.Common.Logging;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting
{
    /// <summary>
    /// Provides a script environment capable of parsing and running script text.
    /// </summary>
    public class ScriptRuntime
    {
        /// <summary>
        /// Anchored at the start and applied after TrimStart, so the comment must be the first
        /// non-whitespace text. It accepts one to four numeric parts, matching the limit of
        /// System.Version.
        /// </summary>
        private static readonly Regex MinVersionRegex = new Regex(@"^//\s*MinLorviLinVersion\s*=\s*(?<version>(?:\d+\.){0,3}\d+)", RegexOptions.Compiled);

        public Scope Scope { get; }

        /// <summary>
        /// Initializes a new instance of type <see cref="ScriptRuntime"/>.
        /// </summary>
        /// <param name="scope">The already run script scope.</param>
        private ScriptRuntime(Scope scope)
        {
            Scope = scope;
        }


        /// <summary>
        /// Runs a script and returns the <see cref="ScriptRuntime"/> in which all root declared variables are available.
        /// </summary>
        /// <param name="scriptText">A text in ECMAScript 6+.</param>
        /// <param name="context">The scope in which to run the code.</param>
        /// <returns>A <see cref="ScriptRuntime"/> object wrapping the scope after running the whole script.</returns>
        public static ScriptRuntime RunScript(string scriptText, Scope? context = null)
        {
            // Esprima records the locations that ScriptException needs for the line number it adds to
            // its message. A null text is parsed as an empty script.
            Script script = new JavaScriptParser().ParseScript(scriptText ?? "");

            // Functions are hoisted into the root scope before any statement runs. A supplied
            // context is used as the root and is extended in place.
            Scope scope = (context ?? new Scope()).WithFunctionDeclarations(script.ChildNodes);
            Task<ValueWrapper?> task = new StatementVisitor(script.ChildNodes.Where(n => n.Type != Nodes.FunctionDeclaration).Cast<Statement>(), scope).VisitAsync();
            // RunScript is synchronous. If a top-level statement leaves work pending, this throws
            // instead of blocking.
            if (!task.IsCompleted)
            {
                throw new InvalidOperationException();
            }

            // GetResult rethrows the script's own exception rather than an AggregateException.
            task.GetAwaiter().GetResult();

            return new ScriptRuntime(scope);
        }

        /// <summary>
        /// If exists, invokes the root function referenced by its name. Does nothing if it doesn't exist.
        /// </summary>
        /// <param name="functionName">The function name to invoke.</param>
        /// <param name="scopeDecorator">The scope that will be inherited by the 'child' scope to be passed to the function body.</param>
        /// <returns>The return value of the invoked function. <see langword="null"/> if not found.</returns>
        /// <exception cref="ArgumentException"></exception>
        public async Task<ValueWrapper?> InvokeRootFunctionIfExistsAsync(string functionName, JsFunctionWrapper.ScopeDecorator? scopeDecorator = null)
        {
            // Only a directly returned promise is awaited, one level deep.
            ValueWrapper? returnValue = InvokeRootFunctionIfExists(functionName, scopeDecorator);
            return returnValue is PromiseWrapper promise
                ? await promise.GetResultAsync()
                : returnValue;
        }

        /// <summary>
        /// If exists, invokes the root function referenced by its name. Does nothing if it doesn't exist.
        /// </summary>
        /// <param name="functionName">The function name to invoke.</param>
        /// <param name="scopeDecorator">The scope that will be inherited by the 'child' scope to be passed to the function body.</param>
        /// <returns>The return value of the invoked function. <see langword="null"/> if not found.</returns>
        /// <exception cref="ArgumentException"></exception>
        public ValueWrapper? InvokeRootFunctionIfExists(string functionName, JsFunctionWrapper.ScopeDecorator? scopeDecorator = null)
        {
            // Looks only in the root dictionary itself, not in any parent scope.
            if (!Scope.TryGetValue(functionName, out ValueWrapper? value))
            {
                return null;
            }


            // A root name bound to something other than a function throws InvalidCastException.
            // The function is always called with no arguments.
            var fn = (FunctionWrapper) value;
            return fn is JsFunctionWrapper jsFunction
                ? jsFunction.Invoke(new ValueWrapper[0], scopeDecorator)
                : fn.Invoke(new ValueWrapper[0]);
        }

        /// <summary>
        /// Tells whether the given script can be run by the currently running Lorvilin or not.
        /// This relies on the presence of a magic comment: <code>// MinLorviLinVersion = x.y.z</code>
        /// If no version is defined or the script is empty, will consider the script as supported.
        /// </summary>
        /// <param name="scriptText">A text in ECMAScript 6+.</param>
        /// <returns><see langword="true"/> if the script is supported by the currently running Lorvilin.</returns>
        public static bool IsScriptSupported(string? scriptText)
        {
            if (string.IsNullOrWhiteSpace(scriptText))
            {
                return true;
            }

            var version = GetMinLorvilinVersion(scriptText!);
            if (version is null)
            {
                Log.Warning("MinLorviLinVersion is not defined, assuming script is supported");
                return true;
            }

            // Unspecified Version parts compare lower than zero, so a required "1.2" is met by a
            // current 1.2.0.
            return VersionHelper.GetCurrentVersion() >= version;
        }

        internal static Version? GetMinLorvilinVersion(string scriptText)
        {
            Match match = MinVersionRegex.Match(scriptText.TrimStart());
            if (!match.Success)
            {
                return null;
            }

            string version = match.Groups["version"].Value;
            // System.Version needs at least two parts, so a single number such as "3" becomes
            // "3.0".
            return new Version(version.Contains(".") ? version : version + ".0");
        }
    }
}
