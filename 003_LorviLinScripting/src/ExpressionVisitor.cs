/*
 * Evaluates Esprima expression nodes against a Scope and turns each one into a ValueWrapper.
 * VisitExpressionAsync dispatches on the node type and recurses through the private visitors.
 * Those visitors read and write variables through the shared scope, and they read, set or call
 * members on the wrappers. WrapExternalInvoke rethrows failures raised by wrapper code as a
 * ScriptException that carries the failing node's location. Every step is async, so an await
 * expression can suspend on a PromiseWrapper's result in the middle of an expression.
 */
using System;
using System.Threading.Tasks;
using System.Linq;
using Esprima.Ast;
using LorviLin.Scripting.Wrappers;

namespace LorviLin.Scripting
{
    /// <summary>
    /// Implements an ExpressionVisitor that visits the syntax belonging to an expression
    /// </summary>
    internal class ExpressionVisitor
    {
        /// <summary>
        /// Identifiers are resolved in this scope and assignments are stored in it, so a later
        /// lookup sees values assigned here.
        /// </summary>
        private readonly Scope _scope;

        /// <summary>
        /// The visitor instance visits the expressions in the given scope context.
        /// </summary>
        /// <param name="scope">Scope context for expression execution</param>
        public ExpressionVisitor(Scope scope)
        {
            _scope = scope;
        }

        /// <summary>
        /// Visits and processes the given expression.
        /// Supported syntax nodes:
        ///   - Literal expressions (constant value of any type)
        ///   - Object expressions (eg. let customObj = { property: 'value' })
        ///   - Identifiers (eg. writing the name of a variable),
        ///   - Member expressions (eg. obj.method or obj.property)
        /// </summary>
        /// <param name="expression">Expression node to execute</param>
        /// <returns>Evaluated result of the given expression</returns>
        public async Task<ValueWrapper> VisitExpressionAsync(Expression expression)
        {
            switch (expression.Type)
            {
                case Nodes.Literal:
                    // Literals and identifiers produce a value directly, with no awaiting.
                    return expression.Cast<Literal>().Wrap();
                case Nodes.ObjectExpression:
                    return await VisitObjectExpressionAsync(expression.Cast<ObjectExpression>());
                case Nodes.Identifier:
                    return _scope.Resolve(expression.Cast<Identifier>());
                case Nodes.MemberExpression:
                    return await VisitMemberExpressionAsync(expression.Cast<MemberExpression>());
                case Nodes.BinaryExpression:
                case Nodes.LogicalExpression:
                    return await VisitBinaryExpressionAsync(expression.Cast<BinaryExpression>());
                case Nodes.UnaryExpression:
                    return await VisitUnaryExpressionAsync(expression.Cast<UnaryExpression>());
                case Nodes.AssignmentExpression:
                    return await VisitAssignmentAsync(expression.Cast<AssignmentExpression>());
                case Nodes.AwaitExpression:
                    return await VisitAwaitExpressionAsync(expression.Cast<AwaitExpression>());
                case Nodes.CallExpression:
                    return await VisitCallExpressionAsync(expression.Cast<CallExpression>());
                case Nodes.ArrayExpression:
                    // All array elements are started through Task.WhenAll, and the results keep
                    // their source order.
                    return new ArrayWrapper(await Task.WhenAll(expression.Cast<ArrayExpression>().Elements.Select(VisitExpressionAsync)));
                default:
                    throw new ScriptException($"Unsupported expression type: {expression.Type}", expression.Location);
            }
        }

        private async Task<ValueWrapper> VisitObjectExpressionAsync(ObjectExpression expr)
        {
            var obj = new ObjectWrapper();
            // A key that is an identifier gives its name. Any other key is evaluated and must be a
            // string wrapper. Property values are evaluated one at a time, in source order.
            foreach (var prop in expr.ChildNodes.Cast<Property>())
            {
                string propName = prop.Key.Type == Nodes.Identifier ? prop.Key.Cast<Identifier>().Name : (await VisitExpressionAsync(prop.Key)).Cast<StringWrapper>().Value;
                var valueWrapper = await VisitExpressionAsync((Expression) prop.Value);
                obj.SetMember(propName, valueWrapper);
            }
            return obj;
        }

        private async Task<ValueWrapper> VisitMemberExpressionAsync(MemberExpression expr)
        {
            // The property name is evaluated before the object. For a.b it is the string "b", and
            // for a[k] it is the value of k.
            var memberName = await VisitMemberExpressionPropertyAsync(expr.Property, expr.Computed);
            var obj = await VisitExpressionAsync(expr.Object);
            return WrapExternalInvoke(
                () => obj.GetMember_Internal(memberName),
                $"Failed to read property {memberName} on type {obj?.GetType().GetScriptVisibleName()}", expr);
        }

        private async Task<ValueWrapper> VisitMemberExpressionPropertyAsync(Expression expr, bool computed)
        {
            return computed ? await VisitExpressionAsync(expr) : new StringWrapper(expr.Cast<Identifier>().Name);
        }

        private async Task<ValueWrapper> VisitBinaryExpressionAsync(BinaryExpression expr)
        {
           var left = await VisitExpressionAsync(expr.Left);
           var right = await VisitExpressionAsync(expr.Right);
           // Both operands are evaluated, left and then right, before the operator receives them.
           // This holds for logical expressions too.
           return WrapExternalInvoke(() => left.ApplyBinaryOperator(expr.Operator, right),
               $"Failed to apply operator {expr.Operator} on type {left.GetType()}", expr);
        }

        private async Task<ValueWrapper> VisitUnaryExpressionAsync(UnaryExpression expr)
        {
            var operand = await VisitExpressionAsync(expr.Argument);
            return WrapExternalInvoke(() => operand.ApplyUnaryOperator(expr.Operator),
                $"Failed to apply operator {expr.Operator} on type {operand.GetType()}", expr);
        }

        private async Task<ValueWrapper> VisitAssignmentAsync(AssignmentExpression assignment)
        {
            var assignedValue = await GetAssignedValueAsync(assignment);
            // An identifier target is stored in the scope and the value is returned, so a = b = 1
            // assigns both names.
            if (assignment.Left.Type == Nodes.Identifier) // Assigning to a variable
            {
                _scope.Assign(assignment.Left.Cast<Identifier>(), assignedValue);
                return assignedValue;
            }
            var leftExpr = assignment.Left.Cast<MemberExpression>(Nodes.MemberExpression,
                $"Cannot assign to node type {assignment.Left.Type}, only MemberExpression are supported");
            // For a member target, the object and the member name are evaluated after the
            // right-hand side.
            var obj = await VisitExpressionAsync(leftExpr.Object);
            string memberName = await GetMemberNameAsync(leftExpr.Property);
            return WrapExternalInvoke(() =>
            {
                obj.SetMember_Internal(memberName, assignedValue);
                return assignedValue;
            }, "Failed to assign property " + memberName + " on type " + obj?.GetType().Name, assignment);
        }

        private async Task<ValueWrapper> GetAssignedValueAsync(AssignmentExpression assignment)
        {
            // The right side is evaluated first. For += and -= the target is then read as an
            // expression and combined with it. For example, with x = 3, x += 2 applies Plus to 3
            // and 2, and the result is the value stored.
            var rightValue = await VisitExpressionAsync(assignment.Right);
            switch(assignment.Operator)
            {
                case AssignmentOperator.Assign:
                    return rightValue;
                case AssignmentOperator.PlusAssign:
                    return (await VisitExpressionAsync((Expression) assignment.Left)).ApplyBinaryOperator(BinaryOperator.Plus, rightValue);
                case AssignmentOperator.MinusAssign:
                    return (await VisitExpressionAsync((Expression) assignment.Left)).ApplyBinaryOperator(BinaryOperator.Minus, rightValue);
                default:
                    throw new ScriptException($"Unsupported assignment operator {assignment.Operator}", assignment.Location);
            }
        }

        private async Task<ValueWrapper> VisitAwaitExpressionAsync(AwaitExpression expr)
        {
            var valueWrapper = await VisitExpressionAsync(expr.Argument);
            // A value that is not a promise is returned unchanged.
            return valueWrapper is PromiseWrapper promise ? await promise.GetResultAsync() : valueWrapper;
        }

        private async Task<ValueWrapper> VisitCallExpressionAsync(CallExpression expr)
        {
            // Arguments are evaluated before the callee expression.
            var argumentValues = await Task.WhenAll(expr.Arguments.Select(VisitExpressionAsync));
            var callee = (await VisitExpressionAsync(expr.Callee)).Cast<FunctionWrapper>(() =>
                new ScriptException("Expression is not a function", expr.Location));
            // Script-defined functions are invoked outside the wrapper, so exceptions they throw
            // propagate as raised and are not rewrapped with this call's message.
            if (callee is JsFunctionWrapper)
                return callee.Invoke(argumentValues);
            return WrapExternalInvoke(() => callee.Invoke(argumentValues),
                "Failed to execute method " + callee?.Name, expr);
        }
        
        /// <summary>
        /// Runs code on the wrapper side and turns any exception into a ScriptException at the
        /// node's location. The given message is prefixed and the original exception is kept as the
        /// inner exception. When the caught exception has an inner exception, that inner message is
        /// used instead of its own.
        /// </summary>
        private static T WrapExternalInvoke<T>(Func<T> fn, string message, Node node)
        {
            try 
            {
                return fn();
            }
            catch(Exception ex)
            {
                string exMessage = ex.InnerException?.Message ?? ex.Message;
                throw new ScriptException($"{message}: {exMessage}", node.Location, ex);
            }
        }

        private async Task<string> GetMemberNameAsync(Expression expr)
        {
            // An identifier property gives its name. Any other expression is evaluated and must be
            // a string wrapper.
            return expr.Type == Nodes.Identifier ? expr.Cast<Identifier>().Name : (await VisitExpressionAsync(expr)).Cast<StringWrapper>().Value;
        }
    }
}
