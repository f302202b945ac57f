using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Esprima.Ast;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting.AsyncStatementIterators
{
    /// <summary>
    /// Runs a list of statements in order, in one scope.
    /// </summary>
    internal class AsyncBlockStatementIterator : IAsyncStatementIterator
    {
        private readonly IEnumerator<Statement> _statements;

        public Scope Scope { get; }

        public Statement Current => _statements.Current;

        public AsyncBlockStatementIterator(IEnumerable<Statement> statements, Scope scope, string? label = null)
        {
            _statements = statements.GetEnumerator();
            Scope = scope;
        }

        public static AsyncBlockStatementIterator FromSingleStatement(Statement statement, Scope scope, string? label = null)
        {
            return new AsyncBlockStatementIterator(new[] { statement }, scope, label);
        }

        /// <summary>
        /// Evaluates the condition once: the result runs the consequent, or the alternate if there
        /// is one, or nothing. The condition must give a boolean.
        /// </summary>
        public static async Task<AsyncBlockStatementIterator> FromIfStatementAsync(IfStatement statement, Scope scope, string? label = null)
        {
            bool condition = await EvaluateConditionAsync(statement.Test, scope);
            Statement? branch = condition ? statement.Consequent : statement.Alternate;
            return branch is null
                ? new AsyncBlockStatementIterator(Enumerable.Empty<Statement>(), scope, label)
                : FromSingleStatement(branch, scope, label);
        }

        public Task<bool> MoveNextAsync()
        {
            return Task.FromResult(_statements.MoveNext());
        }

        internal static async Task<bool> EvaluateConditionAsync(Expression test, Scope scope)
        {
            ValueWrapper value = await new ExpressionVisitor(scope).VisitExpressionAsync(test);
            return value.Cast<BooleanWrapper>(() => new ScriptException("Condition is not a boolean", test.Location)).Value;
        }
    }
}
