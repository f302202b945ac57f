using System.Collections.Generic;
using System.Threading.Tasks;
using Esprima;
using LorviLin.Scripting;
using LorviLin.Scripting.Wrappers;
using ScriptWrappers;
using Xunit;

namespace LorviLin.Tests.Scripting
{
    public class ScriptRuntimeTests
    {
        private static object? Value(ScriptRuntime runtime, string name) => runtime.Scope[name].ToPrimitive();

        [Fact]
        public void ComputesNumbersStringsAndBooleansWithMathAndConsole()
        {
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "let n = (7 - 1) / 4;\n" +
                "let s = 'n=' + n;\n" +
                "console.log(s);\n" +
                "let f = Math.floor(2.7) * 10;\n" +
                "let b = !(n < 1) && s === 'n=1.5';\n" +
                "let none = null;");

            Assert.Equal(1.5, Value(runtime, "n"));
            Assert.Equal("n=1.5", Value(runtime, "s"));
            Assert.Equal(20.0, Value(runtime, "f"));
            Assert.Equal(true, Value(runtime, "b"));
            Assert.Null(Value(runtime, "none"));
        }

        [Fact]
        public void ReadsAndWritesArraysAndObjects()
        {
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "let a = [1, 2];\n" +
                "a.push(3);\n" +
                "let o = { x: 'p', 'y': a };\n" +
                "o.z = a.length;\n" +
                "o['x'] += 'q';\n" +
                "let second = o.y[1];\n" +
                "let has = a.includes(3) && !a.includes(4);\n" +
                "let joined = [o.x, 'r'].join('-') + ['s', 't'].join();");

            Assert.Equal(2.0, Value(runtime, "second"));
            Assert.Equal(true, Value(runtime, "has"));
            Assert.Equal("pq-rs,t", Value(runtime, "joined"));
            var o = (ObjectWrapper) runtime.Scope["o"];
            Assert.Equal(3.0, o.Properties["z"].ToPrimitive());
            Assert.Equal(3, ((ArrayWrapper) o.Properties["y"]).Elements.Count);
        }

        [Fact]
        public void ArrayErrorsAreScriptExceptions()
        {
            Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("let a = [1, 'x'];\nlet j = a.join();"));
            Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("let a = [1];\nlet j = a[0.5];"));
            Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("let o = {};\nlet j = o.missing;"));
        }

        [Fact]
        public void HoistsFunctionsAndKeepsClosures()
        {
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "let total = add(2, 3);\n" +
                "function add(a, b) { return a + b; }\n" +
                "function makeCounter() {\n" +
                "  let count = 0;\n" +
                "  return next;\n" +
                "  function next() { count += 1; return count; }\n" +
                "}\n" +
                "let counter = makeCounter();\n" +
                "counter();\n" +
                "let c = counter();\n" +
                "let other = makeCounter()();");

            Assert.Equal(5.0, Value(runtime, "total"));
            Assert.Equal(2.0, Value(runtime, "c"));
            Assert.Equal(1.0, Value(runtime, "other"));
            Assert.Null(runtime.InvokeRootFunctionIfExists("missing"));
        }

        [Fact]
        public void RunsIfForWhileAndForOf()
        {
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "let sum = 0;\n" +
                "for (let i = 0; i < 4; i += 1) { sum += i; }\n" +
                "let k = 0;\n" +
                "while (k < 3) { k += 1; }\n" +
                "counted: k += 1;\n" +
                "let kind = '';\n" +
                "if (sum < 5) { kind = 'small'; } else if (k < 5) { kind = 'medium'; } else { kind = 'big'; }\n" +
                "let joined = '';\n" +
                "for (const w of ['a', 'b']) { joined += w; }\n" +
                "function firstOver(limit) {\n" +
                "  let n = 0;\n" +
                "  while (true) { n += 1; if (limit < n) { return n; } }\n" +
                "}");

            Assert.Equal(6.0, Value(runtime, "sum"));
            Assert.Equal(4.0, Value(runtime, "k"));
            Assert.Equal("medium", Value(runtime, "kind"));
            Assert.Equal("ab", Value(runtime, "joined"));
            ValueWrapper? over = runtime.InvokeRootFunctionIfExists("firstOver", scope =>
            {
                scope.Add("limit", new NumberWrapper(5));
                return scope;
            });
            Assert.Equal(6.0, over!.ToPrimitive());
        }

        [Fact]
        public async Task AwaitsAsyncFunctionsAndPromises()
        {
            var scope = new Scope { { "host", new Host() } };
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "async function twice(text) { let first = await host.later(text); return first + await host.later(text); }\n" +
                "async function main() { let v = await twice('x'); return v + '!'; }", scope);

            Assert.IsType<PromiseWrapper>(runtime.InvokeRootFunctionIfExists("main"));
            ValueWrapper? result = await runtime.InvokeRootFunctionIfExistsAsync("main");
            Assert.Equal("xx!", result!.ToPrimitive());
        }

        [Fact]
        public void CallsScriptVisibleMembersOfADotNetObject()
        {
            var host = new Host();
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "host.name = 'Bob';\n" +
                "function title() { return host.greet(hat) + ' / ' + host.greet(hat, '?'); }", new Scope { { "host", host } });

            ValueWrapper? title = runtime.InvokeRootFunctionIfExists("title", scope =>
            {
                scope.Add("hat", new StringWrapper("Hi"));
                return scope;
            });

            Assert.Equal("Bob", host.Name.Value);
            Assert.Equal("Hi Bob! / Hi Bob?", title!.ToPrimitive());
            ScriptException error = Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("\nhost.greet();", new Scope { { "host", host } }));
            Assert.Contains("Failed to execute method greet: Parameter count mismatch, expected between 1 and 2, got 0 (line: 2)", error.Message);
        }

        [Fact]
        public void FitsMovesAndDeletesAShape()
        {
            var adapter = new TestShape { Width = 200, Height = 100 };
            var shapes = new List<IInteropShapeAdapter> { adapter };
            ScriptRuntime runtime = ScriptRuntime.RunScript(
                "function layout() { shape.fit(300, 120); shape.left = 10; shape.top = 5; return shape.right; }\n" +
                "function remove() { shape.delete(); }");
            JsFunctionWrapper.ScopeDecorator addShape = scope => { scope.Add("shape", new ShapeWrapper(adapter, shapes)); return scope; };

            Assert.Equal(250.0, runtime.InvokeRootFunctionIfExists("layout", addShape)!.ToPrimitive());
            Assert.Equal(new[] { 240f, 120f, 10f, 5f }, new[] { adapter.Width, adapter.Height, adapter.Left, adapter.Top });
            runtime.InvokeRootFunctionIfExists("remove", addShape);
            Assert.True(adapter.Deleted);
            Assert.Empty(shapes);
        }

        [Fact]
        public void TellsWhetherAScriptIsSupported()
        {
            Assert.True(ScriptRuntime.IsScriptSupported("  // MinLorviLinVersion = 0\nlet a = 1;"));
            Assert.False(ScriptRuntime.IsScriptSupported("// MinLorviLinVersion = 9999.1.2\nlet a = 1;"));
            Assert.True(ScriptRuntime.IsScriptSupported("let a = 1;\n// MinLorviLinVersion = 9999"));
        }

        [Fact]
        public void SyntaxErrorsAndUnsupportedConstructsAreReported()
        {
            ScriptException error = Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("let a = 1;\nlet b = c;"));
            Assert.Equal("Unexpected identifier c (line: 2)", error.Message);
            Assert.Throws<ParserException>(() => ScriptRuntime.RunScript("let a = ;"));

            error = Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("let i = 0;\n\ni++;"));
            Assert.Equal("Unsupported expression type: UpdateExpression (line: 3)", error.Message);
            error = Assert.Throws<ScriptException>(() => ScriptRuntime.RunScript("if (1) { }"));
            Assert.Equal("Condition is not a boolean (line: 1)", error.Message);
        }

        private class Host : ValueWrapper
        {
            [ScriptVisible("name")]
            public StringWrapper Name { get; set; } = new StringWrapper("nobody");

            [ScriptVisible("greet")]
            public StringWrapper Greet(StringWrapper greeting, StringWrapper? end = null)
            {
                return new StringWrapper($"{greeting.Value} {Name.Value}{end?.Value ?? "!"}");
            }

            [ScriptVisible("later")]
            public async Task<StringWrapper> Later(StringWrapper text)
            {
                await Task.Delay(10);
                return text;
            }
        }

        private class TestShape : IInteropShapeAdapter
        {
            public float Width { get; set; }
            public float Height { get; set; }
            public float Left { get; set; }
            public float Top { get; set; }
            public string Name => "Shape 1";
            public bool Deleted { get; private set; }
            public float Right() => Left + Width;
            public float Bottom() => Top + Height;
            public void Delete() => Deleted = true;
        }
    }
}
