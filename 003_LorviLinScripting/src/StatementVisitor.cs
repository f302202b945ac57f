/*
 * Runs a list of script statements with an explicit stack of statement iterators instead of
 * recursion. Block-like statements (blocks, if, while, for, for-of, labelled bodies) push a new
 * iterator rather than running inline. The main loop always advances the iterator on top of the
 * stack and pops it once it is exhausted, which resumes the enclosing one. Each iterator carries
 * the scope its statements run in, and declarations and expressions use that scope. A return
 * statement ends the whole visit at once, however deep the stack is, and that ends the function or
 * script being run.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Esprima;
using Esprima.Ast;
using LorviLin.Scripting.AsyncStatementIterators;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting
{
    internal class StatementVisitor
    {
        private readonly Stack<IAsyncStatementIterator> _statementStack;

        /// <summary>
        /// Stack&lt;T&gt; enumerates from the top, so First() is the most recently pushed iterator,
        /// the same one Peek would return.
        /// </summary>
        private IAsyncStatementIterator Current => _statementStack.First();

        /// <summary>
        /// Used for function bodies, where the body is a single statement run in the function's own
        /// scope.
        /// </summary>
        public StatementVisitor(Statement statement, Scope moduleScope)
        {
            _statementStack = new Stack<IAsyncStatementIterator>();
            _statementStack.Push(AsyncBlockStatementIterator.FromSingleStatement(statement, moduleScope));
        }

        /// <summary>
        /// Used for a script's top-level statements, which the caller has already stripped of
        /// function declarations.
        /// </summary>
        public StatementVisitor(IEnumerable<Statement> statements, Scope moduleScope)
        {
            _statementStack = new Stack<IAsyncStatementIterator>();
            _statementStack.Push(new AsyncBlockStatementIterator(statements, moduleScope));
        }


        public async Task<ValueWrapper?> VisitAsync()
        {
            while (_statementStack.Any())
            {
                // Current is read again on every pass, so an iterator pushed by the previous
                // statement is advanced next. The parent resumes only after that iterator is
                // exhausted and popped.
                while (await Current.MoveNextAsync())
                {
                    Statement statement = Current.Current;
                    switch (statement.Type)
                    {
                        case Nodes.LabeledStatement:
                            await VisitLabeledStatementAsync(statement.Cast<LabeledStatement>());
                            break;
                        case Nodes.IfStatement:
                            await VisitIfStatementAsync(statement.Cast<IfStatement>());
                            break;
                        case Nodes.BlockStatement:
                            VisitBlockStatement(statement.Cast<BlockStatement>());
                            break;
                        case Nodes.WhileStatement:
                            VisitWhileStatement(statement.Cast<WhileStatement>());
                            break;
                        case Nodes.ForOfStatement:
                            await VisitForOrStatementAsync(statement.Cast<ForOfStatement>());
                            break;
                        case Nodes.ForStatement:
                            VisitForStatement(statement.Cast<ForStatement>());
                            break;
                        case Nodes.VariableDeclaration:
                            await VisitVariableDeclarationAsync(statement.Cast<VariableDeclaration>());
                            break;
                        case Nodes.ReturnStatement:
                            // The return value skips every iterator still on the stack. A bare
                            // return gives UndefinedWrapper, while running off the end gives null.
                            return await VisitReturnStatementAsync(statement.Cast<ReturnStatement>());
                        case Nodes.ExpressionStatement:
                            // The expression is evaluated only for its side effects, and its value
                            // is discarded.
                            await new ExpressionVisitor(Current.Scope).VisitExpressionAsync(
                                statement.Cast<ExpressionStatement>().Expression);
                            break;
                        case Nodes.EmptyStatement:
                            break;
                        default:
                            // A FunctionDeclaration reaching this point would throw here. That is
                            // why callers filter function declarations out and hoist them into the
                            // scope instead.
                            throw new System.NotImplementedException($"Unsupported statement type {statement.Type}");
                    }
                }

                _statementStack.Pop();
            }

            return null;
        }

        private async Task VisitLabeledStatementAsync(LabeledStatement statement)
        {
            Scope currentScope = Current.Scope;
            string label = statement.Label.Name!;
            switch (statement.Body.Type)
            {
                case Nodes.IfStatement:
                    await VisitIfStatementAsync(statement.Body.Cast<IfStatement>(), label);
                    break;
                case Nodes.BlockStatement:
                    VisitBlockStatement(statement.Body.Cast<BlockStatement>(), label);
                    break;
                case Nodes.WhileStatement:
                    VisitWhileStatement(statement.Body.Cast<WhileStatement>(), label);
                    break;
                case Nodes.ForOfStatement:
                    await VisitForOrStatementAsync(statement.Body.Cast<ForOfStatement>(), label);
                    break;
                case Nodes.ForStatement:
                    VisitForStatement(statement.Body.Cast<ForStatement>(), label);
                    break;
                case Nodes.EmptyStatement:
                    break;
                default:
                    // Any other labelled statement becomes a one-statement iterator, so the label
                    // still travels with it.
                    _statementStack.Push(AsyncBlockStatementIterator.FromSingleStatement(statement.Body, currentScope, label));
                    break;
            }
        }

        private async Task VisitIfStatementAsync(IfStatement statement, string? label = null)
        {
            // Awaited because the factory is asynchronous. The resulting iterator is pushed, and
            // the chosen branch runs on later passes of the main loop.
            _statementStack.Push(await AsyncBlockStatementIterator.FromIfStatementAsync(statement, Current.Scope,
                label));
        }

        private void VisitBlockStatement(BlockStatement statement, string? label = null)
        {
            // Each block gets a child scope, so its declarations disappear when its iterator is
            // popped. Functions declared in the block are hoisted there before any statement runs.
            Scope subScope = Current.Scope.CreateChild()
                .WithFunctionDeclarations(statement.ChildNodes);
            // Function declarations were already added to the scope, so they are kept out of the
            // statements to execute.
            IEnumerable<Statement> subStatements = statement.ChildNodes.Where(n => n.Type != Nodes.FunctionDeclaration)
                .Cast<Statement>();
            _statementStack.Push(new AsyncBlockStatementIterator(subStatements, subScope, label));
        }

        private void VisitWhileStatement(WhileStatement statement, string? label = null)
        {
            _statementStack.Push(new AsyncWhileStatementIterator(statement, Current.Scope, label));
        }

        private async Task VisitForOrStatementAsync(ForOfStatement statement, string? label = null)
        {
            _statementStack.Push(await AsyncForOfStatementIterator.BuildAsync(statement, Current.Scope, label));
        }

        private void VisitForStatement(ForStatement statement, string? label = null)
        {
            _statementStack.Push(new AsyncForStatementIterator(statement, Current.Scope, label));
        }

        private async Task VisitVariableDeclarationAsync(VariableDeclaration statement)
        {
            // Each declarator is evaluated and bound in turn. With `let a = 1, b = a`, b sees the
            // a just added.
            foreach (Node node in statement.ChildNodes)
            {
                VariableDeclarator declarator = node.Cast<VariableDeclarator>();
                var expressionVisitor = new ExpressionVisitor(Current.Scope);
                // The initializer is evaluated before the name is added. In `let x = x + 1` inside
                // a block, the right-hand x therefore resolves to the outer scope's x.
                ValueWrapper value = await expressionVisitor.VisitExpressionAsync(declarator.Init);
                // Scope is a Dictionary, so declaring the same name twice in one scope throws
                // ArgumentException rather than overwriting it.
                Current.Scope.Add(
                    declarator.Id.Cast<Identifier>().Name ?? throw new System.InvalidOperationException(),
                    value
                );
            }
        }

        private async Task<ValueWrapper> VisitReturnStatementAsync(ReturnStatement statement)
        {
            if (statement.Argument is null)
            {
                return new UndefinedWrapper();
            }

            ValueWrapper returnValue = await new ExpressionVisitor(Current.Scope).VisitExpressionAsync(statement.Argument);
            return returnValue;
        }
    }
}
