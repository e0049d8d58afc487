/*
 * Checks the reflection helpers with three sample types: Sample, with public and private members
 * and a Dispose that records its call; Lonely, reachable only through a private constructor; and
 * Faulty, whose constructor throws. Tests share Sample's static counter and Singleton<Sample>
 * state, so the singleton test releases its instance at the end and counter reads only check
 * presence.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Framework.Extension;
using Framework.FastReflection;
using Framework.SystemEx;
using Xunit;

namespace Framework.Tests
{
    [Serializable]
    public class Sample : IDisposable
    {
        /// <summary>
        /// Static and shared by every test, so Created depends on which tests ran first.
        /// </summary>
        private static int created;

        private string secret = "hidden";

        public Sample()
            : this("empty", 0)
        {
        }

        public Sample(string name, int number)
        {
            Name = name;
            Number = number;
            Created = ++created;
        }

        /// <summary>
        /// CreateInstance reaches this when given a Sample; it sets neither Number nor Created.
        /// </summary>
        private Sample(Sample other)
        {
            Name = "copy of " + other.Name;
        }

        public string Name { get; set; }

        public int Number;

        public int Created;

        public List<string> Items = new List<string>();

        public bool Disposed;

        private static string Shout(string text)
        {
            return text.ToUpperInvariant();
        }

        private string Join(string a, int b)
        {
            return secret + a + b;
        }

        public void Dispose()
        {
            Disposed = true;
        }
    }

    public class Lonely
    {
        private Lonely(string name, Uri address)
        {
            Name = name ?? "none";
        }

        public string Name;
    }

    public class Faulty
    {
        public Faulty()
        {
            throw new InvalidOperationException("not now");
        }
    }

    public class ReflectionTests
    {
        [Fact]
        public void ConstructorInvokerBuildsThroughTheCache()
        {
            var constructor = typeof(Sample).GetConstructor(new[] { typeof(string), typeof(int) });
            var sample = (Sample)constructor.FastInvoke("a", 2);
            var invoker = FastReflectionFactories.ConstructorInvokerFactory.Create(constructor);

            Assert.Equal("a", sample.Name);
            Assert.Equal(2, sample.Number);
            Assert.Equal("b", ((Sample)invoker.Invoke("b", 3)).Name);
            // Swapped argument types are cast, not converted, so the invoker throws.
            Assert.Throws<InvalidCastException>(() => invoker.Invoke(3, "b"));
        }

        [Fact]
        public void CreateInstanceMatchesArgumentsOrFallsBackToTheSmallestConstructor()
        {
            // CreateInstance picks the constructor whose parameters fit the arguments, including
            // the private copy constructor.
            Assert.Equal("x", ((Sample)typeof(Sample).CreateInstance("x", 5)).Name);
            Assert.Equal("copy of y", ((Sample)typeof(Sample).CreateInstance(new Sample("y", 1))).Name);
            // No constructor takes a Guid, so the smallest one runs: Sample().
            Assert.Equal("empty", ((Sample)typeof(Sample).CreateInstance(Guid.Empty)).Name);
            // The private two-argument constructor runs with nulls.
            Assert.Equal("none", ((Lonely)typeof(Lonely).CreateInstance()).Name);
            // An interface or a null type yields null rather than an exception.
            Assert.Null(typeof(IDisposable).CreateInstance());
            Assert.Null(((Type)null).CreateInstance());
        }

        [Fact]
        public void DeepCloneCopiesTheGraph()
        {
            var sample = new Sample("a", 1);
            sample.Items.Add("x");
            // The clone's list is a separate object, so adding to it leaves the original with one
            // item; null clones to null, and a non-serializable type throws ArgumentException.
            var clone = sample.DeepClone();
            clone.Items.Add("y");

            Assert.Equal("a", clone.Name);
            Assert.Single(sample.Items);
            Assert.Null(((Sample)null).DeepClone());
            Assert.Throws<ArgumentException>(() => new ReflectionTests().DeepClone());
        }

        [Fact]
        public void FailuresAreTracedAsErrorsAndWarnings()
        {
            var log = new StringWriter();
            // The listener captures trace output; Flush runs before removal so the text reaches
            // the StringWriter.
            var listener = new TextWriterTraceListener(log);
            Trace.Listeners.Add(listener);
            try
            {
                // object is serializable as a declared type; the test class it holds is not.
                Assert.ThrowsAny<Exception>(() => ((object)new ReflectionTests()).DeepClone());
                Assert.Null("Missing".InvokeMethod(new Sample()));
                listener.Flush();
            }
            finally
            {
                Trace.Listeners.Remove(listener);
            }

            // TextWriterTraceListener writes each event as category, id 0 and message, so these
            // lines show the clone failure traced as an error and the unknown method as a warning.
            Assert.Contains("Error: 0 : Deep clone failed: Framework.Tests.ReflectionTests", log.ToString());
            Assert.Contains("Warning: 0 : System.MissingMethodException", log.ToString());
        }

        [Fact]
        public void IfThenAndIfDefaultThenPickTheirValues()
        {
            // A default value is replaced by the fallback; with two values, the first is for
            // default input and the second for any other.
            Assert.Equal(5, 0.IfDefaultThen(5));
            Assert.Equal(3, 3.IfDefaultThen(5));
            Assert.Equal("d", ((string)null).IfDefaultThen("d", "n"));
            Assert.Equal("n", "x".IfDefaultThen("d", "n"));
            // A false condition keeps the original unless a third value is given.
            Assert.Equal("x", "x".IfThen(false, "t"));
            Assert.Equal("f", "x".IfThen(false, "t", "f"));
        }

        [Fact]
        public void RuntimeExtReachesMembersByName()
        {
            var sample = new Sample("a", 1);

            // The private Join returns secret + "b" + 2 = "hiddenb2"; private static methods and
            // fields are reached the same way.
            Assert.Equal("hiddenb2", "Join".InvokeMethod(sample, "b", 2));
            Assert.Equal("LOUD", "Shout".InvokeStaticMethod(typeof(Sample), "loud"));
            Assert.Equal("hidden", "secret".InvokeGetField(sample));
            Assert.Equal("a", "Name".InvokeGetProperty(sample));
            // The counter's value depends on other tests, so only its presence is checked.
            Assert.NotNull("created".InvokeStaticGetField(typeof(Sample)));
            Assert.Equal(Environment.NewLine, "NewLine".InvokeStaticGetProperty(typeof(Environment)));
            // Failures are logged and give null.
            Assert.Null("Missing".InvokeMethod(sample));
            Assert.Null("missing".InvokeGetField(sample));
            // Too few arguments also gives null.
            Assert.Null("Join".InvokeMethod(sample, "wrong"));

            var field = typeof(Sample).GetField("Number");
            RuntimeExt.SetValue(field, sample, 9);
            var property = typeof(List<string>).GetProperty("Item");
            var items = new List<string> { "p" };
            // The extra argument is the index for the List indexer, so this writes items[0].
            RuntimeExt.SetValue(property, items, "q", 0);
            Assert.Equal(9, RuntimeExt.GetValue(field, sample));
            Assert.Equal("q", RuntimeExt.GetValue(property, items, 0));
            // A null target invokes the static Math.Abs, giving 2.
            Assert.Equal(2, RuntimeExt.Invoke(typeof(Math).GetMethod("Abs", new[] { typeof(int) }), null, -2));
        }

        [Fact]
        public void SingletonCreatesOnceUntilReleased()
        {
            // Arguments count only when the instance is first made, so the later "two" is ignored.
            var first = Singleton<Sample>.GetInstance("one", 1);
            var again = Singleton<Sample>.GetInstance("two", 2);

            Assert.True(Singleton<Sample>.HasInstance);
            Assert.Same(first, again);
            Assert.Equal("one", Singleton<Sample>.Instance.Name);
            // Release disposes and forgets the instance; the next Instance read builds a fresh one
            // with the parameterless constructor, and the second Release clears it again.
            Singleton<Sample>.Release();
            Assert.True(first.Disposed);
            Assert.False(Singleton<Sample>.HasInstance);
            Assert.Equal("empty", Singleton<Sample>.Instance.Name);
            Singleton<Sample>.Release();
            // The constructor's error reaches the caller instead of a null instance.
            Assert.Equal("not now", Assert.Throws<InvalidOperationException>(() => Singleton<Faulty>.Instance).Message);
            Assert.False(Singleton<Faulty>.HasInstance);
        }

        [Fact]
        public void ReferenceCountingSharesAnInstanceUntilTheLastRelease()
        {
            // A fresh key keeps this test apart from any other mapping.
            var key = Guid.NewGuid().ToString();
            var args = new object[] { "shared", 4 };
            // Equal key and arguments share one instance whatever comparer is passed, while
            // different arguments get their own.
            var first = key.AcquireMapping<string, Sample>(null, args);
            var second = key.AcquireMapping<string, Sample>(StringComparer.Ordinal, new object[] { "shared", 4 });
            var other = key.AcquireMapping<string, Sample>(null, new object[] { "other", 4 });

            Assert.Same(first, second);
            Assert.NotSame(first, other);
            // The first release still returns the live instance; the second returns null and
            // disposes it, so the next acquire builds a new one.
            Assert.Same(first, key.ReleaseMapping<string, Sample>(null, args));
            Assert.False(first.Disposed);
            Assert.Null(key.ReleaseMapping<string, Sample>(null, args));
            Assert.True(first.Disposed);
            Assert.NotSame(first, key.AcquireMapping<string, Sample>(null, args));
            // A null key yields null.
            Assert.Null(((string)null).AcquireMapping<string, Sample>());
        }
    }
}
