using System.Threading.Tasks;
using Esprima.Ast;

namespace LorviLin.Scripting.AsyncStatementIterators
{
    /// <summary>
    /// Hands the statements of one block, loop or branch to the StatementVisitor one at a time.
    /// The iterators are handed the statement's label, if any, and leave it unused, since break and
    /// continue are not supported.
    /// </summary>
    internal interface IAsyncStatementIterator
    {
        /// <summary>
        /// The scope in which the current statement runs.
        /// </summary>
        Scope Scope { get; }

        /// <summary>
        /// The statement to run next; valid after MoveNextAsync has returned true.
        /// </summary>
        Statement Current { get; }

        /// <summary>
        /// Moves to the next statement, evaluating any loop or branch condition on the way.
        /// </summary>
        /// <returns><see langword="false"/> once there is nothing left to run.</returns>
        Task<bool> MoveNextAsync();
    }
}
